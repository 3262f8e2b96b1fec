/*
 * Declares one slice of the partial EF Core context IFsHistSeriesContext: a long run of entity
 * sets, each typed to its own series entity, so every series is queried as a separate set with its
 * own row type rather than through one shared table filtered by a key. Every set is protected
 * virtual, so only the context and classes derived from it can query these sets directly, and a
 * derived context can override any of them. The sets have no methods and no call order between
 * them. They belong to the context instance that holds them and share its change tracker and
 * connection, so they carry the context's rule of not being used from several threads at once.
 */
using Microsoft.EntityFrameworkCore;

namespace IFs.Data;

internal partial class IFsHistSeriesContext : DbContext
{
    /// <summary>
    /// This run of sets is grouped by the number after SSP, and each number has a plain set
    /// followed by ConflictAdj, ConflictAdjHi and ConflictAdjLo variants. Every variant is its own
    /// entity type, so code that picks a scenario at run time has to switch between properties
    /// rather than pass a parameter to one set.
    /// </summary>
    protected virtual DbSet<SeriesForecastGiniRaoSSP1ConflictAdjLo> SeriesForecastGiniRaoSSP1ConflictAdjLo { get; set; }

    /// <summary>
    /// The plain SSP2 set and its three ConflictAdj variants are separate types. Rows saved through
    /// one are never visible through another, even if their columns match.
    /// </summary>
    protected virtual DbSet<SeriesForecastGiniRaoSSP2> SeriesForecastGiniRaoSSP2 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2ConflictAdj> SeriesForecastGiniRaoSSP2ConflictAdj { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2ConflictAdjHi> SeriesForecastGiniRaoSSP2ConflictAdjHi { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP2ConflictAdjLo> SeriesForecastGiniRaoSSP2ConflictAdjLo { get; set; }

    /// <summary>
    /// The SSP3 group keeps the same four-set order as SSP2 (plain, ConflictAdj, Hi, Lo). Code that
    /// indexes these sets by position relies on that order staying the same in every group.
    /// </summary>
    protected virtual DbSet<SeriesForecastGiniRaoSSP3> SeriesForecastGiniRaoSSP3 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3ConflictAdj> SeriesForecastGiniRaoSSP3ConflictAdj { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3ConflictAdjHi> SeriesForecastGiniRaoSSP3ConflictAdjHi { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP3ConflictAdjLo> SeriesForecastGiniRaoSSP3ConflictAdjLo { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4> SeriesForecastGiniRaoSSP4 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4ConflictAdj> SeriesForecastGiniRaoSSP4ConflictAdj { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4ConflictAdjHi> SeriesForecastGiniRaoSSP4ConflictAdjHi { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP4ConflictAdjLo> SeriesForecastGiniRaoSSP4ConflictAdjLo { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5> SeriesForecastGiniRaoSSP5 { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5ConflictAdj> SeriesForecastGiniRaoSSP5ConflictAdj { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5ConflictAdjHi> SeriesForecastGiniRaoSSP5ConflictAdjHi { get; set; }

    protected virtual DbSet<SeriesForecastGiniRaoSSP5ConflictAdjLo> SeriesForecastGiniRaoSSP5ConflictAdjLo { get; set; }

    /// <summary>
    /// The arms export and import sets are separate types from SeriesArmsImpTotImp further down. A
    /// query meant for one of these cannot be pointed at another by changing a filter.
    /// </summary>
    protected virtual DbSet<SeriesArmsExportsGDP> SeriesArmsExportsGDP { get; set; }

    protected virtual DbSet<SeriesArmsImportsGDP> SeriesArmsImportsGDP { get; set; }

    protected virtual DbSet<SeriesPovLineNationalWB> SeriesPovLineNationalWB { get; set; }

    /// <summary>
    /// SeriesPovLineNationalWB2017 is a distinct entity type from SeriesPovLineNationalWB just
    /// above, not a filtered view of it. Code reading one will see none of the other's rows.
    /// </summary>
    protected virtual DbSet<SeriesPovLineNationalWB2017> SeriesPovLineNationalWB2017 { get; set; }

    protected virtual DbSet<SeriesLaborAgriSector> SeriesLaborAgriSector { get; set; }

    /// <summary>
    /// The three PovGap sets here carry a Povcal suffix. SeriesPovertyGap1c90perDay later in the
    /// class is a separate type with a differently spelled name, so a search by name alone will not
    /// find all poverty-gap sets.
    /// </summary>
    protected virtual DbSet<SeriesPovGap1D90cperDayPovcal> SeriesPovGap1D90cperDayPovcal { get; set; }

    protected virtual DbSet<SeriesPovGap3D20perDayPovcal> SeriesPovGap3D20perDayPovcal { get; set; }

    protected virtual DbSet<SeriesPovGap5D50cperDayPovcal> SeriesPovGap5D50cperDayPovcal { get; set; }

    /// <summary>
    /// SeriesGovtDebtGDPIMF, SeriesGovtDebtGenGDPIMF and the later SeriesGovtDebtGDP are three
    /// unrelated sets. Choosing the wrong property silently returns a different series, not an
    /// error.
    /// </summary>
    protected virtual DbSet<SeriesGovtDebtGDPIMF> SeriesGovtDebtGDPIMF { get; set; }

    protected virtual DbSet<SeriesGovtDebtGenGDPIMF> SeriesGovtDebtGenGDPIMF { get; set; }

    /// <summary>
    /// SeriesAidRecGrantTotRev and the later SeriesAidRecGrantTotal are separate sets whose names
    /// differ only in their last word.
    /// </summary>
    protected virtual DbSet<SeriesAidRecGrantTotRev> SeriesAidRecGrantTotRev { get; set; }

    /// <summary>
    /// From here through VaddICTGDP, each property name drops the Series prefix that its entity
    /// type carries. Under EF Core's default naming, the property name rather than the type name
    /// gives the table name when nothing else configures one, so renaming one of these properties
    /// can change the table it maps to.
    /// </summary>
    protected virtual DbSet<SeriesExportGoodSer> ExportGoodSer { get; set; }

    protected virtual DbSet<SeriesImportGoodSer> ImportGoodSer { get; set; }

    /// <summary>
    /// The property is spelled AIDRecGNI with capitals, unlike SeriesAidRecGrantTotRev above. Code
    /// that looks up sets by name must match this exact casing.
    /// </summary>
    protected virtual DbSet<SeriesAIDRecGNI> AIDRecGNI { get; set; }

    protected virtual DbSet<SeriesXCurActBalGDP> XCurActBalGDP { get; set; }

    /// <summary>
    /// The Vadd sets (Ag, Man, Ind, Ser, ICTGDP) are five independent types. Any total built across
    /// them has to be computed by the caller, because the context holds no combined set.
    /// </summary>
    protected virtual DbSet<SeriesVaddAg> VaddAg { get; set; }

    protected virtual DbSet<SeriesVaddMan> VaddMan { get; set; }

    protected virtual DbSet<SeriesVaddInd> VaddInd { get; set; }

    protected virtual DbSet<SeriesVaddSer> VaddSer { get; set; }

    protected virtual DbSet<SeriesVaddICTGDP> VaddICTGDP { get; set; }

    protected virtual DbSet<SeriesIncBelow1D25cWDI2011> SeriesIncBelow1D25cWDI2011 { get; set; }

    /// <summary>
    /// Remittance sets come in four: paid and received, each as a raw set and a GDP set. The GDP
    /// sets are separate entities, not values computed from the raw sets.
    /// </summary>
    protected virtual DbSet<SeriesXWorkerRemitPaid> SeriesXWorkerRemitPaid { get; set; }

    protected virtual DbSet<SeriesXWorkerRemitPaidGDP> SeriesXWorkerRemitPaidGDP { get; set; }

    protected virtual DbSet<SeriesXWorkerRemitReceived> SeriesXWorkerRemitReceived { get; set; }

    protected virtual DbSet<SeriesXWorkerRemitReceivedGDP> SeriesXWorkerRemitReceivedGDP { get; set; }

    /// <summary>
    /// Merchandise and services trade each appear as a raw set plus a GDP set, in the order exports
    /// then imports. This differs from ExportGoodSer and ImportGoodSer above, which have no GDP
    /// counterparts among these sets.
    /// </summary>
    protected virtual DbSet<SeriesExportsMerchandise> SeriesExportsMerchandise { get; set; }

    protected virtual DbSet<SeriesExportsMerchandiseGDP> SeriesExportsMerchandiseGDP { get; set; }

    protected virtual DbSet<SeriesImportsMerchandise> SeriesImportsMerchandise { get; set; }

    protected virtual DbSet<SeriesImportsMerchandiseGDP> SeriesImportsMerchandiseGDP { get; set; }

    protected virtual DbSet<SeriesExportServices> SeriesExportServices { get; set; }

    protected virtual DbSet<SeriesExportServicesGDP> SeriesExportServicesGDP { get; set; }

    protected virtual DbSet<SeriesImportServices> SeriesImportServices { get; set; }

    protected virtual DbSet<SeriesImportServicesGDP> SeriesImportServicesGDP { get; set; }

    protected virtual DbSet<SeriesArmsImpTotImp> SeriesArmsImpTotImp { get; set; }

    /// <summary>
    /// The four ICT trade sets pair goods and services with exports and imports. Each is a separate
    /// entity, so a change to one type's shape does not affect the others.
    /// </summary>
    protected virtual DbSet<SeriesICTGoodsExportExpGoods> SeriesICTGoodsExportExpGoods { get; set; }

    protected virtual DbSet<SeriesICTGoodsImportImpGoods> SeriesICTGoodsImportImpGoods { get; set; }

    protected virtual DbSet<SeriesICTSerExportExpSer> SeriesICTSerExportExpSer { get; set; }

    protected virtual DbSet<SeriesICTSerImportImpSer> SeriesICTSerImportImpSer { get; set; }

    protected virtual DbSet<SeriesOresMetsExMerchEx> SeriesOresMetsExMerchEx { get; set; }

    protected virtual DbSet<SeriesOresMetsImMerchIm> SeriesOresMetsImMerchIm { get; set; }

    protected virtual DbSet<SeriesHouseConGDP> SeriesHouseConGDP { get; set; }

    protected virtual DbSet<SeriesGovConGDP> SeriesGovConGDP { get; set; }

    protected virtual DbSet<SeriesInvestGrCapFormGDP> SeriesInvestGrCapFormGDP { get; set; }

    protected virtual DbSet<SeriesGDPInformalElgin> SeriesGDPInformalElgin { get; set; }

    protected virtual DbSet<SeriesGDPInformalBlended> SeriesGDPInformalBlended { get; set; }

    /// <summary>
    /// The nine LaborInformal sets are arranged as three triples (InfSec, HH, FormSec). Within each
    /// triple the total set comes first, then the female set, then the male set.
    /// </summary>
    protected virtual DbSet<SeriesLaborInformalInfSecTotalInformal> SeriesLaborInformalInfSecTotalInformal { get; set; }

    protected virtual DbSet<SeriesLaborInformalFemaleInformalSec> SeriesLaborInformalFemaleInformalSec { get; set; }

    protected virtual DbSet<SeriesLaborInformalMaleInformalSec> SeriesLaborInformalMaleInformalSec { get; set; }

    protected virtual DbSet<SeriesLaborInformalHHTotalInformal> SeriesLaborInformalHHTotalInformal { get; set; }

    protected virtual DbSet<SeriesLaborInformalFemaleHHInformal> SeriesLaborInformalFemaleHHInformal { get; set; }

    protected virtual DbSet<SeriesLaborInformalMaleHHInformal> SeriesLaborInformalMaleHHInformal { get; set; }

    protected virtual DbSet<SeriesLaborInformalFormSecTotalInformal> SeriesLaborInformalFormSecTotalInformal { get; set; }

    protected virtual DbSet<SeriesLaborInformalFemaleFormalSec> SeriesLaborInformalFemaleFormalSec { get; set; }

    protected virtual DbSet<SeriesLaborInformalMaleFormalSec> SeriesLaborInformalMaleFormalSec { get; set; }

    protected virtual DbSet<SeriesGovSSWelBenExp> SeriesGovSSWelBenExp { get; set; }

    protected virtual DbSet<SeriesGovtPensionGDP> SeriesGovtPensionGDP { get; set; }

    protected virtual DbSet<SeriesTaxCorpTot> SeriesTaxCorpTot { get; set; }

    protected virtual DbSet<SeriesTaxSocSecCurRev> SeriesTaxSocSecCurRev { get; set; }

    protected virtual DbSet<SeriesTaxGoodSerCurRev> SeriesTaxGoodSerCurRev { get; set; }

    /// <summary>
    /// The government revenue sets that follow come from differently suffixed sources (IMF, OECD,
    /// Calc, FM). Each is its own entity, so comparing them requires a query per set.
    /// </summary>
    protected virtual DbSet<SeriesTotRevGDPIMF> SeriesTotRevGDPIMF { get; set; }

    protected virtual DbSet<SeriesGovRevOECDGDP> SeriesGovRevOECDGDP { get; set; }

    protected virtual DbSet<SeriesGovtCalcRevTotGDP> SeriesGovtCalcRevTotGDP { get; set; }

    protected virtual DbSet<SeriesGovtCurRevGDP> SeriesGovtCurRevGDP { get; set; }

    protected virtual DbSet<SeriesGovtCalcRevCenGDP> SeriesGovtCalcRevCenGDP { get; set; }

    protected virtual DbSet<SeriesGovtGenRevGDPFM> SeriesGovtGenRevGDPFM { get; set; }

    /// <summary>
    /// The expenditure sets mirror the revenue run above: a total, a calculated total, a central
    /// and a calculated central, then an FM set.
    /// </summary>
    protected virtual DbSet<SeriesGovTotalOutlaysGDP> SeriesGovTotalOutlaysGDP { get; set; }

    protected virtual DbSet<SeriesGovtCalcExpendTotGDP> SeriesGovtCalcExpendTotGDP { get; set; }

    protected virtual DbSet<SeriesGovExpenseGDP> SeriesGovExpenseGDP { get; set; }

    protected virtual DbSet<SeriesGovtCalcExpendCenGDP> SeriesGovtCalcExpendCenGDP { get; set; }

    protected virtual DbSet<SeriesGovtGenExpGDPFM> SeriesGovtGenExpGDPFM { get; set; }

    protected virtual DbSet<SeriesXWBLoansGDP> SeriesXWBLoansGDP { get; set; }

    protected virtual DbSet<SeriesXIMFCreditGDP> SeriesXIMFCreditGDP { get; set; }

    protected virtual DbSet<SeriesXDEBTPPGGDP> SeriesXDEBTPPGGDP { get; set; }

    protected virtual DbSet<SeriesXDEBTPNGGDP> SeriesXDEBTPNGGDP { get; set; }

    /// <summary>
    /// SeriesXDEBT and SeriesXDEBTGDP are separate types, so a ratio in one is not derived from the
    /// other at query time.
    /// </summary>
    protected virtual DbSet<SeriesXDEBT> SeriesXDEBT { get; set; }

    protected virtual DbSet<SeriesXDEBTGDP> SeriesXDEBTGDP { get; set; }

    protected virtual DbSet<SeriesAidRecGrantTotal> SeriesAidRecGrantTotal { get; set; }

    protected virtual DbSet<SeriesGovtDebtGDP> SeriesGovtDebtGDP { get; set; }

    /// <summary>
    /// The flow sets from XFDIInflowsGDP through XFlowsIMFNonConGDP are all separate GDP-suffixed
    /// entities. Summing across them means querying each set.
    /// </summary>
    protected virtual DbSet<SeriesXFDIInflowsGDP> SeriesXFDIInflowsGDP { get; set; }

    protected virtual DbSet<SeriesXFDIOutflowsGDP> SeriesXFDIOutflowsGDP { get; set; }

    protected virtual DbSet<SeriesXPortBondsGDP> SeriesXPortBondsGDP { get; set; }

    protected virtual DbSet<SeriesXPortEquityGDP> SeriesXPortEquityGDP { get; set; }

    protected virtual DbSet<SeriesXReservesGDP> SeriesXReservesGDP { get; set; }

    protected virtual DbSet<SeriesXFlowsIBRDGDP> SeriesXFlowsIBRDGDP { get; set; }

    protected virtual DbSet<SeriesXFlowsIDAGDP> SeriesXFlowsIDAGDP { get; set; }

    protected virtual DbSet<SeriesXFlowsIMFConGDP> SeriesXFlowsIMFConGDP { get; set; }

    protected virtual DbSet<SeriesXFlowsIMFNonConGDP> SeriesXFlowsIMFNonConGDP { get; set; }

    /// <summary>
    /// SeriesPopForeign sits among the financial-flow sets but has its own entity type, so its
    /// position in the class has no effect on its mapping.
    /// </summary>
    protected virtual DbSet<SeriesPopForeign> SeriesPopForeign { get; set; }

    protected virtual DbSet<SeriesXIncPaymentsGDP> SeriesXIncPaymentsGDP { get; set; }

    protected virtual DbSet<SeriesXIncReceiptsGDP> SeriesXIncReceiptsGDP { get; set; }

    protected virtual DbSet<SeriesIncShareL20> SeriesIncShareL20 { get; set; }

    protected virtual DbSet<SeriesGINIExtended> SeriesGINIExtended { get; set; }

    /// <summary>
    /// The IncBelow sets mix WDI and Povcal suffixes for what look like parallel thresholds. Each
    /// suffix names a distinct type, so code that expects one source must pick the matching
    /// property.
    /// </summary>
    protected virtual DbSet<SeriesIncBelow2DollarPovCal2015> SeriesIncBelow2DollarPovCal2015 { get; set; }

    protected virtual DbSet<SeriesIncBelow1D90cWDI> SeriesIncBelow1D90cWDI { get; set; }

    protected virtual DbSet<SeriesIncBelow1D90cPovcal> SeriesIncBelow1D90cPovcal { get; set; }

    protected virtual DbSet<SeriesIncBelow3D10cWDI> SeriesIncBelow3D10cWDI { get; set; }

    protected virtual DbSet<SeriesPovertyGap1c90perDay> SeriesPovertyGap1c90perDay { get; set; }

    protected virtual DbSet<SeriesIncBelow3D20cPovcal> SeriesIncBelow3D20cPovcal { get; set; }

    protected virtual DbSet<SeriesIncBelow5D50cPovcal> SeriesIncBelow5D50cPovcal { get; set; }

    protected virtual DbSet<SeriesIncBelowNPLWDI> SeriesIncBelowNPLWDI { get; set; }

    protected virtual DbSet<SeriesTaxImportDutiesRev> SeriesTaxImportDutiesRev { get; set; }

    /// <summary>
    /// The Exo education sets come in two groups (25 and 15) ordered TOTAL, FEMALE, MALE. This
    /// order differs from the MYS forecast sets below, which run Male, Female, BothSexes.
    /// </summary>
    protected virtual DbSet<SeriesExoEDYRSAG25TOTAL> SeriesExoEDYRSAG25TOTAL { get; set; }

    protected virtual DbSet<SeriesExoEDYRSAG25FEMALE> SeriesExoEDYRSAG25FEMALE { get; set; }

    protected virtual DbSet<SeriesExoEDYRSAG25MALE> SeriesExoEDYRSAG25MALE { get; set; }

    protected virtual DbSet<SeriesExoEDYRSAG15TOTAL> SeriesExoEDYRSAG15TOTAL { get; set; }

    protected virtual DbSet<SeriesExoEDYRSAG15FEMALE> SeriesExoEDYRSAG15FEMALE { get; set; }

    protected virtual DbSet<SeriesExoEDYRSAG15MALE> SeriesExoEDYRSAG15MALE { get; set; }

    /// <summary>
    /// Thirty MYS forecast sets follow, grouped by sex (Male, Female, BothSexes), then by the 25
    /// and 15 variants, then SSP1 through SSP5, each with the Rev23 suffix. That gives three sexes,
    /// two variants and five scenarios, and every combination is a separate entity type.
    /// </summary>
    protected virtual DbSet<SeriesForecastMYSMaleAbove25YRsIIASASSP1Rev23> SeriesForecastMYSMaleAbove25YRsIIASASSP1Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSMaleAbove25YRsIIASASSP2Rev23> SeriesForecastMYSMaleAbove25YRsIIASASSP2Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSMaleAbove25YRsIIASASSP3Rev23> SeriesForecastMYSMaleAbove25YRsIIASASSP3Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSMaleAbove25YRsIIASASSP4Rev23> SeriesForecastMYSMaleAbove25YRsIIASASSP4Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSMaleAbove25YRsIIASASSP5Rev23> SeriesForecastMYSMaleAbove25YRsIIASASSP5Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSMaleAbove15YRsIIASASSP1Rev23> SeriesForecastMYSMaleAbove15YRsIIASASSP1Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSMaleAbove15YRsIIASASSP2Rev23> SeriesForecastMYSMaleAbove15YRsIIASASSP2Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSMaleAbove15YRsIIASASSP3Rev23> SeriesForecastMYSMaleAbove15YRsIIASASSP3Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSMaleAbove15YRsIIASASSP4Rev23> SeriesForecastMYSMaleAbove15YRsIIASASSP4Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSMaleAbove15YRsIIASASSP5Rev23> SeriesForecastMYSMaleAbove15YRsIIASASSP5Rev23 { get; set; }

    /// <summary>
    /// The Female group repeats the Male group's layout, with 25 before 15 and SSP1 to SSP5 in
    /// each. Code that steps through groups can rely on this layout only as long as it stays the
    /// same.
    /// </summary>
    protected virtual DbSet<SeriesForecastMYSFemaleAbove25YRsIIASASSP1Rev23> SeriesForecastMYSFemaleAbove25YRsIIASASSP1Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSFemaleAbove25YRsIIASASSP2Rev23> SeriesForecastMYSFemaleAbove25YRsIIASASSP2Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSFemaleAbove25YRsIIASASSP3Rev23> SeriesForecastMYSFemaleAbove25YRsIIASASSP3Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSFemaleAbove25YRsIIASASSP4Rev23> SeriesForecastMYSFemaleAbove25YRsIIASASSP4Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSFemaleAbove25YRsIIASASSP5Rev23> SeriesForecastMYSFemaleAbove25YRsIIASASSP5Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSFemaleAbove15YRsIIASASSP1Rev23> SeriesForecastMYSFemaleAbove15YRsIIASASSP1Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSFemaleAbove15YRsIIASASSP2Rev23> SeriesForecastMYSFemaleAbove15YRsIIASASSP2Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSFemaleAbove15YRsIIASASSP3Rev23> SeriesForecastMYSFemaleAbove15YRsIIASASSP3Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSFemaleAbove15YRsIIASASSP4Rev23> SeriesForecastMYSFemaleAbove15YRsIIASASSP4Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSFemaleAbove15YRsIIASASSP5Rev23> SeriesForecastMYSFemaleAbove15YRsIIASASSP5Rev23 { get; set; }

    /// <summary>
    /// The BothSexes sets are their own types, not unions of the Male and Female sets, so their
    /// rows are stored and queried independently.
    /// </summary>
    protected virtual DbSet<SeriesForecastMYSBothSexesAbove25YRsIIASASSP1Rev23> SeriesForecastMYSBothSexesAbove25YRsIIASASSP1Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSBothSexesAbove25YRsIIASASSP2Rev23> SeriesForecastMYSBothSexesAbove25YRsIIASASSP2Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSBothSexesAbove25YRsIIASASSP3Rev23> SeriesForecastMYSBothSexesAbove25YRsIIASASSP3Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSBothSexesAbove25YRsIIASASSP4Rev23> SeriesForecastMYSBothSexesAbove25YRsIIASASSP4Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSBothSexesAbove25YRsIIASASSP5Rev23> SeriesForecastMYSBothSexesAbove25YRsIIASASSP5Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSBothSexesAbove15YRsIIASASSP1Rev23> SeriesForecastMYSBothSexesAbove15YRsIIASASSP1Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSBothSexesAbove15YRsIIASASSP2Rev23> SeriesForecastMYSBothSexesAbove15YRsIIASASSP2Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSBothSexesAbove15YRsIIASASSP3Rev23> SeriesForecastMYSBothSexesAbove15YRsIIASASSP3Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSBothSexesAbove15YRsIIASASSP4Rev23> SeriesForecastMYSBothSexesAbove15YRsIIASASSP4Rev23 { get; set; }

    protected virtual DbSet<SeriesForecastMYSBothSexesAbove15YRsIIASASSP5Rev23> SeriesForecastMYSBothSexesAbove15YRsIIASASSP5Rev23 { get; set; }

    /// <summary>
    /// The EdPriDrp sets list Gr1 to Gr6 for Male, then Gr1 to Gr6 for Female, which gives twelve
    /// separate entity types with no shared grade parameter.
    /// </summary>
    protected virtual DbSet<SeriesEdPriDrpGr1Male> SeriesEdPriDrpGr1Male { get; set; }

    protected virtual DbSet<SeriesEdPriDrpGr2Male> SeriesEdPriDrpGr2Male { get; set; }

    protected virtual DbSet<SeriesEdPriDrpGr3Male> SeriesEdPriDrpGr3Male { get; set; }

    protected virtual DbSet<SeriesEdPriDrpGr4Male> SeriesEdPriDrpGr4Male { get; set; }

    protected virtual DbSet<SeriesEdPriDrpGr5Male> SeriesEdPriDrpGr5Male { get; set; }

    protected virtual DbSet<SeriesEdPriDrpGr6Male> SeriesEdPriDrpGr6Male { get; set; }

    /// <summary>
    /// The Female grade sets start here and mirror the Male sets above one for one.
    /// </summary>
    protected virtual DbSet<SeriesEdPriDrpGr1Female> SeriesEdPriDrpGr1Female { get; set; }

    protected virtual DbSet<SeriesEdPriDrpGr2Female> SeriesEdPriDrpGr2Female { get; set; }

    protected virtual DbSet<SeriesEdPriDrpGr3Female> SeriesEdPriDrpGr3Female { get; set; }

    protected virtual DbSet<SeriesEdPriDrpGr4Female> SeriesEdPriDrpGr4Female { get; set; }

    protected virtual DbSet<SeriesEdPriDrpGr5Female> SeriesEdPriDrpGr5Female { get; set; }

    /// <summary>
    /// Gr6Female is the last set declared in this part of the class.
    /// </summary>
    protected virtual DbSet<SeriesEdPriDrpGr6Female> SeriesEdPriDrpGr6Female { get; set; }
}
