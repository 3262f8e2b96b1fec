/*
 * Binds each of many database tables to an entity type that takes its whole column layout from
 * ForecastDyad. None of these classes declares members of its own, so a change to ForecastDyad
 * reaches every table here at once. The Table attribute, not the class name, decides which table a
 * type maps to. Each class name here matches its table string, but renaming a class alone leaves
 * its table unchanged. The regions only group the types and play no part in the mapping.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data;

#region Uncertain linkages

/// <summary>
/// The XDYAD set has twelve types: the base table, then the suffixes AGR, ENE, ICT, MAN, MAT and
/// SER, then MIL, FDI, AID, MIGRANT and LOR.
/// </summary>
[Table("XDYAD")]
public class XDYAD : ForecastDyad
{
}

[Table("XDYADAGR")]
public class XDYADAGR : ForecastDyad
{
}

[Table("XDYADENE")]
public class XDYADENE : ForecastDyad
{
}

[Table("XDYADICT")]
public class XDYADICT : ForecastDyad
{
}

[Table("XDYADMAN")]
public class XDYADMAN : ForecastDyad
{
}

[Table("XDYADMAT")]
public class XDYADMAT : ForecastDyad
{
}

[Table("XDYADSER")]
public class XDYADSER : ForecastDyad
{
}

/// <summary>
/// The DYADTARIFFRATE, DYADTARIFFREV and DYADTRADECOMPLEMENT groups each use the same six suffixes
/// as XDYAD, from AGR to SER, in the same order.
/// </summary>
[Table("DYADTARIFFRATEAGR")]
public class DYADTARIFFRATEAGR : ForecastDyad
{
}

[Table("DYADTARIFFRATEENE")]
public class DYADTARIFFRATEENE : ForecastDyad
{
}

[Table("DYADTARIFFRATEICT")]
public class DYADTARIFFRATEICT : ForecastDyad
{
}

[Table("DYADTARIFFRATEMAN")]
public class DYADTARIFFRATEMAN : ForecastDyad
{
}

[Table("DYADTARIFFRATEMAT")]
public class DYADTARIFFRATEMAT : ForecastDyad
{
}

[Table("DYADTARIFFRATESER")]
public class DYADTARIFFRATESER : ForecastDyad
{
}

[Table("DYADTARIFFREVAGR")]
public class DYADTARIFFREVAGR : ForecastDyad
{
}

[Table("DYADTARIFFREVENE")]
public class DYADTARIFFREVENE : ForecastDyad
{
}

[Table("DYADTARIFFREVICT")]
public class DYADTARIFFREVICT : ForecastDyad
{
}

[Table("DYADTARIFFREVMAN")]
public class DYADTARIFFREVMAN : ForecastDyad
{
}

[Table("DYADTARIFFREVMAT")]
public class DYADTARIFFREVMAT : ForecastDyad
{
}

[Table("DYADTARIFFREVSER")]
public class DYADTARIFFREVSER : ForecastDyad
{
}

[Table("DYADTRADECOMPLEMENTAGR")]
public class DYADTRADECOMPLEMENTAGR : ForecastDyad
{
}

[Table("DYADTRADECOMPLEMENTENE")]
public class DYADTRADECOMPLEMENTENE : ForecastDyad
{
}

[Table("DYADTRADECOMPLEMENTICT")]
public class DYADTRADECOMPLEMENTICT : ForecastDyad
{
}

[Table("DYADTRADECOMPLEMENTMAN")]
public class DYADTRADECOMPLEMENTMAN : ForecastDyad
{
}

[Table("DYADTRADECOMPLEMENTMAT")]
public class DYADTRADECOMPLEMENTMAT : ForecastDyad
{
}

[Table("DYADTRADECOMPLEMENTSER")]
public class DYADTRADECOMPLEMENTSER : ForecastDyad
{
}

[Table("XDYADMIL")]
public class XDYADMIL : ForecastDyad
{
}

[Table("XDYADFDI")]
public class XDYADFDI : ForecastDyad
{
}

[Table("XDYADAID")]
public class XDYADAID : ForecastDyad
{
}

[Table("XDYADMIGRANT")]
public class XDYADMIGRANT : ForecastDyad
{
}

[Table("XDYADLOR")]
public class XDYADLOR : ForecastDyad
{
}

#endregion

#region Closed forms

/// <summary>
/// The closed-form types have no per-suffix variants; each maps to one table.
/// </summary>
[Table("DYADMIGRANTFORCED")]
public class DYADMIGRANTFORCED : ForecastDyad
{
}

[Table("DYADMIGRANTFORCEDRETURN")]
public class DYADMIGRANTFORCEDRETURN : ForecastDyad
{
}

[Table("DYADPOPFOREIGNFORCED")]
public class DYADPOPFOREIGNFORCED : ForecastDyad
{
}

[Table("DYADMIGFORCEDTARGETPCTPOP")]
public class DYADMIGFORCEDTARGETPCTPOP : ForecastDyad
{
}

[Table("DYADMIGVOLTARGETPCTPOP")]
public class DYADMIGVOLTARGETPCTPOP : ForecastDyad
{
}

#endregion

#region Manual linkages

/// <summary>
/// MDYAD mirrors the XDYAD set suffix for suffix, twelve types in the same order, so each XDYAD
/// table has an MDYAD counterpart of matching name.
/// </summary>
[Table("MDYAD")]
public class MDYAD : ForecastDyad
{
}

[Table("MDYADAGR")]
public class MDYADAGR : ForecastDyad
{
}

[Table("MDYADENE")]
public class MDYADENE : ForecastDyad
{
}

[Table("MDYADICT")]
public class MDYADICT : ForecastDyad
{
}

[Table("MDYADMAN")]
public class MDYADMAN : ForecastDyad
{
}

[Table("MDYADMAT")]
public class MDYADMAT : ForecastDyad
{
}

[Table("MDYADSER")]
public class MDYADSER : ForecastDyad
{
}

[Table("MDYADMIL")]
public class MDYADMIL : ForecastDyad
{
}

[Table("MDYADFDI")]
public class MDYADFDI : ForecastDyad
{
}

[Table("MDYADAID")]
public class MDYADAID : ForecastDyad
{
}

[Table("MDYADMIGRANT")]
public class MDYADMIGRANT : ForecastDyad
{
}

[Table("MDYADLOR")]
public class MDYADLOR : ForecastDyad
{
}

#endregion

#region Fixed geography

/// <summary>
/// Distance is bound like every other dyad and carries the same inherited columns.
/// </summary>
[Table("Distance")]
public class Distance : ForecastDyad
{
}

#endregion

#region Static dyadic linkages

[Table("DYADALLIANCE")]
public class DYADALLIANCE : ForecastDyad
{
}

[Table("DYADIGO")]
public class DYADIGO : ForecastDyad
{
}

[Table("DYADTREATY")]
public class DYADTREATY : ForecastDyad
{
}

#endregion

#region Dynamic dyadic linkages

[Table("DYADBANDWIDTH")]
public class DYADBANDWIDTH : ForecastDyad
{
}

[Table("DYADDEPENDENCE")]
public class DYADDEPENDENCE : ForecastDyad
{
}

[Table("DYADINFLUENCE")]
public class DYADINFLUENCE : ForecastDyad
{
}

/// <summary>
/// The DYADINF_ tables keep underscores in their names, and the Table strings must spell them
/// exactly as the database does.
/// </summary>
[Table("DYADINF_AID_PCTGDP")]
public class DYADINF_AID_PCTGDP : ForecastDyad
{
}

[Table("DYADINF_AID_PCTTOTALAID")]
public class DYADINF_AID_PCTTOTALAID : ForecastDyad
{
}

[Table("DYADINF_ARMS_PCTGDSMIL")]
public class DYADINF_ARMS_PCTGDSMIL : ForecastDyad
{
}

[Table("DYADINF_ARMS_PCTMONADICARMS")]
public class DYADINF_ARMS_PCTMONADICARMS : ForecastDyad
{
}

[Table("DYADINF_ARMSBANDWIDTH")]
public class DYADINF_ARMSBANDWIDTH : ForecastDyad
{
}

[Table("DYADINF_LOR_AVG")]
public class DYADINF_LOR_AVG : ForecastDyad
{
}

[Table("DYADINF_TOTALTRADE_PCTGDP")]
public class DYADINF_TOTALTRADE_PCTGDP : ForecastDyad
{
}

[Table("DYADINF_TOTALTRADE_PCTMONADICTRADE")]
public class DYADINF_TOTALTRADE_PCTMONADICTRADE : ForecastDyad
{
}

[Table("DYADINF_TRADEBANDWIDTH")]
public class DYADINF_TRADEBANDWIDTH : ForecastDyad
{
}

[Table("DYADPOPFOREIGN")]
public class DYADPOPFOREIGN : ForecastDyad
{
}

[Table("DYADMILMSTOCK")]
public class DYADMILMSTOCK : ForecastDyad
{
}

[Table("DYADMIGRANTVOL")]
public class DYADMIGRANTVOL : ForecastDyad
{
}

[Table("DYADPOPFOREIGNVOL")]
public class DYADPOPFOREIGNVOL : ForecastDyad
{
}

/// <summary>
/// A new dyad table follows the same pattern: an empty ForecastDyad subclass with a Table attribute
/// naming the table.
/// </summary>
[Table("DYADTRADEAGREEMENTINDEX")]
public class DYADTRADEAGREEMENTINDEX : ForecastDyad
{
}

#endregion
