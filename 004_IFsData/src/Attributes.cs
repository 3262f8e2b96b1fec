/*
 * Declares 106 internal entity classes, each deriving from Series with no members of its own and
 * tagged with a [Table] attribute that names the database table it maps to. Data access that
 * honours System.ComponentModel.DataAnnotations.Schema.TableAttribute reads and writes each series
 * through its class. The class picks the table, while the shape of every row comes from Series.
 * The types share no state and need no call order; they differ only in type identity and table
 * name. In 101 classes the table name equals the class name; in the other five the table name
 * holds a '%' that the class name leaves out.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    /// <summary>
    /// The Table string, not the class name, decides the mapped table. Renaming this class leaves
    /// its table unchanged, while editing the string points the class at a different table whose
    /// columns must still fit what Series declares.
    /// </summary>
    [Table("SeriesWaterImprovedAccessPerIMAGEREF1P5C")]
    internal class SeriesWaterImprovedAccessPerIMAGEREF1P5C : Series
    {
        /// <summary>
        /// An explicit public parameterless constructor stays available even if a constructor with
        /// parameters is added later. Without it, such an addition would remove the implicit one
        /// and break any creation through new T() or a where T : new() constraint. The body is
        /// empty, so an instance is set up only by whatever Series does on construction.
        /// </summary>
        public SeriesWaterImprovedAccessPerIMAGEREF1P5C() { }
    }
    [Table("SeriesExoSANITATIONIMPROVED")]
    internal class SeriesExoSANITATIONIMPROVED : Series
    {
        public SeriesExoSANITATIONIMPROVED() { }
    }
    [Table("SeriesExoWATSAFEPIPED")]
    internal class SeriesExoWATSAFEPIPED : Series
    {
        public SeriesExoWATSAFEPIPED() { }
    }
    /// <summary>
    /// Table names are matched as whole strings, so SeriesFreedom and SeriesFreedomEcon map to two
    /// separate tables even though one name is a prefix of the other.
    /// </summary>
    [Table("SeriesFreedom")]
    internal class SeriesFreedom : Series
    {
        public SeriesFreedom() { }
    }
    [Table("SeriesFreedomEcon")]
    internal class SeriesFreedomEcon : Series
    {
        public SeriesFreedomEcon() { }
    }
    [Table("SeriesCorruption")]
    internal class SeriesCorruption : Series
    {
        public SeriesCorruption() { }
    }
    [Table("SeriesCorruptionCPINew")]
    internal class SeriesCorruptionCPINew : Series
    {
        public SeriesCorruptionCPINew() { }
    }
    [Table("SeriesGovWBDoingBusinessCostofStarting")]
    internal class SeriesGovWBDoingBusinessCostofStarting : Series
    {
        public SeriesGovWBDoingBusinessCostofStarting() { }
    }
    [Table("SeriesGovBusinessRegulationIndex")]
    internal class SeriesGovBusinessRegulationIndex : Series
    {
        public SeriesGovBusinessRegulationIndex() { }
    }
    [Table("SeriesPolityDemoc")]
    internal class SeriesPolityDemoc : Series
    {
        public SeriesPolityDemoc() { }
    }
    [Table("SeriesPolityAutoc")]
    internal class SeriesPolityAutoc : Series
    {
        public SeriesPolityAutoc() { }
    }
    [Table("SeriesPolyarchy")]
    internal class SeriesPolyarchy : Series
    {
        public SeriesPolyarchy() { }
    }
    [Table("SeriesGEM")]
    internal class SeriesGEM : Series
    {
        public SeriesGEM() { }
    }
    [Table("SeriesEthnic1")]
    internal class SeriesEthnic1 : Series
    {
        public SeriesEthnic1() { }
    }
    [Table("SeriesEthnic2")]
    internal class SeriesEthnic2 : Series
    {
        public SeriesEthnic2() { }
    }
    /// <summary>
    /// C# identifiers cannot contain '%', so the class is SeriesICTInternetPop while the attribute
    /// keeps the exact table name SeriesICTInternet%Pop. This string is the only place that exact
    /// name is spelled. Hand-written SQL against the table must write it as a delimited identifier,
    /// since '%' is not allowed in a regular SQL identifier.
    /// </summary>
    [Table("SeriesICTInternet%Pop")]
    internal class SeriesICTInternetPop : Series
    {
        public SeriesICTInternetPop() { }
    }
    [Table("SeriesPoliticalEmbeddCOWJDM")]
    internal class SeriesPoliticalEmbeddCOWJDM : Series
    {
        public SeriesPoliticalEmbeddCOWJDM() { }
    }
    [Table("SeriesDrugPrevalenceRateAmphetamines")]
    internal class SeriesDrugPrevalenceRateAmphetamines : Series
    {
        public SeriesDrugPrevalenceRateAmphetamines() { }
    }
    [Table("SeriesPopYouthBulgeBy15")]
    internal class SeriesPopYouthBulgeBy15 : Series
    {
        public SeriesPopYouthBulgeBy15() { }
    }
    [Table("SeriesDrugPrevalenceRateCocaine")]
    internal class SeriesDrugPrevalenceRateCocaine : Series
    {
        public SeriesDrugPrevalenceRateCocaine() { }
    }
    /// <summary>
    /// This is the second '%' case: table SeriesHealthExpend%ofGDPForDM, class
    /// SeriesHealthExpendofGDPForDM. Code that derives a table name from a type would miss this
    /// table if it used the type name, so it has to read this attribute instead.
    /// </summary>
    [Table("SeriesHealthExpend%ofGDPForDM")]
    internal class SeriesHealthExpendofGDPForDM : Series
    {
        public SeriesHealthExpendofGDPForDM() { }
    }
    [Table("SeriesDrugPrevalenceRateOpiates")]
    internal class SeriesDrugPrevalenceRateOpiates : Series
    {
        public SeriesDrugPrevalenceRateOpiates() { }
    }
    [Table("SeriesConsumptionperCapitaDM")]
    internal class SeriesConsumptionperCapitaDM : Series
    {
        public SeriesConsumptionperCapitaDM() { }
    }
    [Table("SeriesDrugPrevalenceRatePrescriptionOpioids")]
    internal class SeriesDrugPrevalenceRatePrescriptionOpioids : Series
    {
        public SeriesDrugPrevalenceRatePrescriptionOpioids() { }
    }
    /// <summary>
    /// The IHME and RegAvg drug classes from here to SeriesDrugPrevPresOpRegAvg are distinct types
    /// from the DrugPrevalenceRate classes above. A query through one class reads only its own
    /// table, and nothing in this file links or merges the sources.
    /// </summary>
    [Table("SeriesDrugPrevalenceAmphetaminesIHME")]
    internal class SeriesDrugPrevalenceAmphetaminesIHME : Series
    {
        public SeriesDrugPrevalenceAmphetaminesIHME() { }
    }
    [Table("SeriesDrugPrevalenceCocaineIHME")]
    internal class SeriesDrugPrevalenceCocaineIHME : Series
    {
        public SeriesDrugPrevalenceCocaineIHME() { }
    }
    [Table("SeriesDrOpiodPrevIHME")]
    internal class SeriesDrOpiodPrevIHME : Series
    {
        public SeriesDrOpiodPrevIHME() { }
    }
    [Table("SeriesDrugPrevAmphetamineRegAvg")]
    internal class SeriesDrugPrevAmphetamineRegAvg : Series
    {
        public SeriesDrugPrevAmphetamineRegAvg() { }
    }
    [Table("SeriesDrugPrevCocaineRegAvg")]
    internal class SeriesDrugPrevCocaineRegAvg : Series
    {
        public SeriesDrugPrevCocaineRegAvg() { }
    }
    [Table("SeriesDrugPrevOpiateRegAvg")]
    internal class SeriesDrugPrevOpiateRegAvg : Series
    {
        public SeriesDrugPrevOpiateRegAvg() { }
    }
    [Table("SeriesDrugPrevPresOpRegAvg")]
    internal class SeriesDrugPrevPresOpRegAvg : Series
    {
        public SeriesDrugPrevPresOpRegAvg() { }
    }
    [Table("SeriesPopulation65PlusMill")]
    internal class SeriesPopulation65PlusMill : Series
    {
        public SeriesPopulation65PlusMill() { }
    }
    [Table("SeriesViolenceSelfHarm")]
    internal class SeriesViolenceSelfHarm : Series
    {
        public SeriesViolenceSelfHarm() { }
    }
    [Table("SeriesViolencePoliticalPoliceExecution")]
    internal class SeriesViolencePoliticalPoliceExecution : Series
    {
        public SeriesViolencePoliticalPoliceExecution() { }
    }
    [Table("SeriesViolenceInterpersonWomenChild")]
    internal class SeriesViolenceInterpersonWomenChild : Series
    {
        public SeriesViolenceInterpersonWomenChild() { }
    }
    [Table("SeriesViolenceInterpersonOther")]
    internal class SeriesViolenceInterpersonOther : Series
    {
        public SeriesViolenceInterpersonOther() { }
    }
    [Table("SeriesViolenceInterpersonWomenAdult")]
    internal class SeriesViolenceInterpersonWomenAdult : Series
    {
        public SeriesViolenceInterpersonWomenAdult() { }
    }
    [Table("SeriesViolenceInterpersonChild")]
    internal class SeriesViolenceInterpersonChild : Series
    {
        public SeriesViolenceInterpersonChild() { }
    }
    /// <summary>
    /// SeriesSocietalViolenceDeathsTotal has its own table beside the Violence classes around it.
    /// Nothing here sums those tables into it, so each is read and written on its own, and a change
    /// to one leaves the others as stored.
    /// </summary>
    [Table("SeriesSocietalViolenceDeathsTotal")]
    internal class SeriesSocietalViolenceDeathsTotal : Series
    {
        public SeriesSocietalViolenceDeathsTotal() { }
    }
    [Table("SeriesViolencePoliticalConflictTerror")]
    internal class SeriesViolencePoliticalConflictTerror : Series
    {
        public SeriesViolencePoliticalConflictTerror() { }
    }
    [Table("SeriesNPOW")]
    internal class SeriesNPOW : Series
    {
        public SeriesNPOW() { }
    }
    [Table("SeriesEUMembership")]
    internal class SeriesEUMembership : Series
    {
        public SeriesEUMembership() { }
    }
    [Table("SeriesGenIneqInd")]
    internal class SeriesGenIneqInd : Series
    {
        public SeriesGenIneqInd() { }
    }
    /// <summary>
    /// The five SeriesConflictProbHegreSSP classes differ only in the digit of their table name.
    /// Because each is its own type, code selects one of the five by choosing the type; for
    /// example, SeriesConflictProbHegreSSP3 reads only the SeriesConflictProbHegreSSP3 table.
    /// </summary>
    [Table("SeriesConflictProbHegreSSP1")]
    internal class SeriesConflictProbHegreSSP1 : Series
    {
        public SeriesConflictProbHegreSSP1() { }
    }
    [Table("SeriesConflictProbHegreSSP2")]
    internal class SeriesConflictProbHegreSSP2 : Series
    {
        public SeriesConflictProbHegreSSP2() { }
    }
    [Table("SeriesConflictProbHegreSSP3")]
    internal class SeriesConflictProbHegreSSP3 : Series
    {
        public SeriesConflictProbHegreSSP3() { }
    }
    [Table("SeriesConflictProbHegreSSP4")]
    internal class SeriesConflictProbHegreSSP4 : Series
    {
        public SeriesConflictProbHegreSSP4() { }
    }
    [Table("SeriesConflictProbHegreSSP5")]
    internal class SeriesConflictProbHegreSSP5 : Series
    {
        public SeriesConflictProbHegreSSP5() { }
    }
    /// <summary>
    /// Twenty classes starting here share the SeriesSFPITF prefix, ending with
    /// SeriesSFPITFConsolidatedMagAvg. In C# they are still unrelated types whose only common base
    /// is Series, so code cannot treat them as one group except through Series.
    /// </summary>
    [Table("SeriesSFPITFEthnicWarEv")]
    internal class SeriesSFPITFEthnicWarEv : Series
    {
        public SeriesSFPITFEthnicWarEv() { }
    }
    [Table("SeriesSFPITFInternalWarEv")]
    internal class SeriesSFPITFInternalWarEv : Series
    {
        public SeriesSFPITFInternalWarEv() { }
    }
    [Table("SeriesSFPITFGenocideMag")]
    internal class SeriesSFPITFGenocideMag : Series
    {
        public SeriesSFPITFGenocideMag() { }
    }
    [Table("SeriesSFPITFGenocideEv")]
    internal class SeriesSFPITFGenocideEv : Series
    {
        public SeriesSFPITFGenocideEv() { }
    }
    [Table("SeriesSFPITFRegTranMag")]
    internal class SeriesSFPITFRegTranMag : Series
    {
        public SeriesSFPITFRegTranMag() { }
    }
    [Table("SeriesSFPITFRegTranEv")]
    internal class SeriesSFPITFRegTranEv : Series
    {
        public SeriesSFPITFRegTranEv() { }
    }
    [Table("SeriesSFPITFRevolWarMag")]
    internal class SeriesSFPITFRevolWarMag : Series
    {
        public SeriesSFPITFRevolWarMag() { }
    }
    [Table("SeriesSFPITFRevolWarEv")]
    internal class SeriesSFPITFRevolWarEv : Series
    {
        public SeriesSFPITFRevolWarEv() { }
    }
    [Table("SeriesSFPITFEthnicWarMag")]
    internal class SeriesSFPITFEthnicWarMag : Series
    {
        public SeriesSFPITFEthnicWarMag() { }
    }
    [Table("SeriesSFPITFConsolidatedMag")]
    internal class SeriesSFPITFConsolidatedMag : Series
    {
        public SeriesSFPITFConsolidatedMag() { }
    }
    [Table("SeriesSFPITFConsolidatedEv")]
    internal class SeriesSFPITFConsolidatedEv : Series
    {
        public SeriesSFPITFConsolidatedEv() { }
    }
    /// <summary>
    /// The Prob, Y1Prob and MagAvg variants each get a table of their own rather than sharing the
    /// Ev or Mag tables. Each is therefore loaded through its own class, and a row written through
    /// one of them does not appear through another.
    /// </summary>
    [Table("SeriesSFPITFInternalWarEvProb")]
    internal class SeriesSFPITFInternalWarEvProb : Series
    {
        public SeriesSFPITFInternalWarEvProb() { }
    }
    [Table("SeriesSFPITFDomInstabilityEvProb")]
    internal class SeriesSFPITFDomInstabilityEvProb : Series
    {
        public SeriesSFPITFDomInstabilityEvProb() { }
    }
    [Table("SeriesSFPITFConsolidatedEvProb")]
    internal class SeriesSFPITFConsolidatedEvProb : Series
    {
        public SeriesSFPITFConsolidatedEvProb() { }
    }
    [Table("SeriesSFPITFInternalWarY1Prob")]
    internal class SeriesSFPITFInternalWarY1Prob : Series
    {
        public SeriesSFPITFInternalWarY1Prob() { }
    }
    [Table("SeriesSFPITFDomInstabilityY1Prob")]
    internal class SeriesSFPITFDomInstabilityY1Prob : Series
    {
        public SeriesSFPITFDomInstabilityY1Prob() { }
    }
    [Table("SeriesSFPITFConsolidatedY1Prob")]
    internal class SeriesSFPITFConsolidatedY1Prob : Series
    {
        public SeriesSFPITFConsolidatedY1Prob() { }
    }
    [Table("SeriesSFPITFInternalWarMagAvg")]
    internal class SeriesSFPITFInternalWarMagAvg : Series
    {
        public SeriesSFPITFInternalWarMagAvg() { }
    }
    [Table("SeriesSFPITFDomInstabilityMagAvg")]
    internal class SeriesSFPITFDomInstabilityMagAvg : Series
    {
        public SeriesSFPITFDomInstabilityMagAvg() { }
    }
    [Table("SeriesSFPITFConsolidatedMagAvg")]
    internal class SeriesSFPITFConsolidatedMagAvg : Series
    {
        public SeriesSFPITFConsolidatedMagAvg() { }
    }
    /// <summary>
    /// SeriesDiploEmbassyOut is stored apart from SeriesDiploEmbassyMaxGlobal below, just as the
    /// IGO and Treaty series are apart from their Max tables. Nothing in this file keeps a series
    /// and its Max table in step, so updating one leaves the other as it was.
    /// </summary>
    [Table("SeriesDiploEmbassyOut")]
    internal class SeriesDiploEmbassyOut : Series
    {
        public SeriesDiploEmbassyOut() { }
    }
    [Table("SeriesDiploIGOWeightedTotal")]
    internal class SeriesDiploIGOWeightedTotal : Series
    {
        public SeriesDiploIGOWeightedTotal() { }
    }
    [Table("SeriesDiploTreatyWeightedSign1Rat2")]
    internal class SeriesDiploTreatyWeightedSign1Rat2 : Series
    {
        public SeriesDiploTreatyWeightedSign1Rat2() { }
    }
    [Table("SeriesDiploINGOProgrammatic")]
    internal class SeriesDiploINGOProgrammatic : Series
    {
        public SeriesDiploINGOProgrammatic() { }
    }
    [Table("SeriesDiploDistanceToEurope")]
    internal class SeriesDiploDistanceToEurope : Series
    {
        public SeriesDiploDistanceToEurope() { }
    }
    [Table("SeriesHTCtpi")]
    internal class SeriesHTCtpi : Series
    {
        public SeriesHTCtpi() { }
    }
    [Table("SeriesHTCgri")]
    internal class SeriesHTCgri : Series
    {
        public SeriesHTCgri() { }
    }
    [Table("SeriesDiploINGOAdvocacy")]
    internal class SeriesDiploINGOAdvocacy : Series
    {
        public SeriesDiploINGOAdvocacy() { }
    }
    /// <summary>
    /// The Max classes have the same empty shape as the series they sit beside. Only the table name
    /// tells them apart, so swapping the strings between a series and its Max class would silently
    /// exchange their data.
    /// </summary>
    [Table("SeriesDiploEmbassyMaxGlobal")]
    internal class SeriesDiploEmbassyMaxGlobal : Series
    {
        public SeriesDiploEmbassyMaxGlobal() { }
    }
    [Table("SeriesDiploIGOWeightMax")]
    internal class SeriesDiploIGOWeightMax : Series
    {
        public SeriesDiploIGOWeightMax() { }
    }
    [Table("SeriesDiploTreatyWeightedSign1Rat2Max")]
    internal class SeriesDiploTreatyWeightedSign1Rat2Max : Series
    {
        public SeriesDiploTreatyWeightedSign1Rat2Max() { }
    }
    [Table("SeriesExoSFINTLWARALL")]
    internal class SeriesExoSFINTLWARALL : Series
    {
        public SeriesExoSFINTLWARALL() { }
    }
    /// <summary>
    /// SeriesSFUCDPConsolidatedEv does not share the SeriesSFPITF prefix, although its name ends
    /// like SeriesSFPITFConsolidatedEv. It maps to a separate table, and the two classes are
    /// unrelated apart from Series.
    /// </summary>
    [Table("SeriesSFUCDPConsolidatedEv")]
    internal class SeriesSFUCDPConsolidatedEv : Series
    {
        public SeriesSFUCDPConsolidatedEv() { }
    }
    /// <summary>
    /// These are the third and fourth '%' cases: class SeriesLaborSecIndTot maps to
    /// SeriesLaborSecInd%Tot, and SeriesLaborSecSerTot to SeriesLaborSecSer%Tot. Removing either
    /// attribute would leave the table name to convention, which cannot produce a '%' from a C#
    /// name, so the table would no longer be found.
    /// </summary>
    [Table("SeriesLaborSecInd%Tot")]
    internal class SeriesLaborSecIndTot : Series
    {
        public SeriesLaborSecIndTot() { }
    }
    [Table("SeriesLaborSecSer%Tot")]
    internal class SeriesLaborSecSerTot : Series
    {
        public SeriesLaborSecSerTot() { }
    }
    [Table("SeriesCulExComDum")]
    internal class SeriesCulExComDum : Series
    {
        public SeriesCulExComDum() { }
    }
    /// <summary>
    /// The water withdrawal and resource classes from here on each map to a separate table. For
    /// example, SeriesWaterResTotalRenew, SeriesWaterResTotalRenewSurface and
    /// SeriesWaterResTotalRenewGround are three tables. No code here derives one from the others,
    /// so their values are only what was stored in each.
    /// </summary>
    [Table("SeriesWaterwithdMunicipal")]
    internal class SeriesWaterwithdMunicipal : Series
    {
        public SeriesWaterwithdMunicipal() { }
    }
    [Table("SeriesWaterwithdIndustrial")]
    internal class SeriesWaterwithdIndustrial : Series
    {
        public SeriesWaterwithdIndustrial() { }
    }
    [Table("SeriesWaterwithdAgriculture")]
    internal class SeriesWaterwithdAgriculture : Series
    {
        public SeriesWaterwithdAgriculture() { }
    }
    [Table("SeriesWaterResTotalRenewSurface")]
    internal class SeriesWaterResTotalRenewSurface : Series
    {
        public SeriesWaterResTotalRenewSurface() { }
    }
    [Table("SeriesWaterResTotalRenewGround")]
    internal class SeriesWaterResTotalRenewGround : Series
    {
        public SeriesWaterResTotalRenewGround() { }
    }
    [Table("SeriesWaterResExploitSurface")]
    internal class SeriesWaterResExploitSurface : Series
    {
        public SeriesWaterResExploitSurface() { }
    }
    [Table("SeriesWaterResExploitGround")]
    internal class SeriesWaterResExploitGround : Series
    {
        public SeriesWaterResExploitGround() { }
    }
    [Table("SeriesWaterSurfaceWithD")]
    internal class SeriesWaterSurfaceWithD : Series
    {
        public SeriesWaterSurfaceWithD() { }
    }
    [Table("SeriesWaterGroundWithD")]
    internal class SeriesWaterGroundWithD : Series
    {
        public SeriesWaterGroundWithD() { }
    }
    [Table("SeriesWaterFossilWithdrawal")]
    internal class SeriesWaterFossilWithdrawal : Series
    {
        public SeriesWaterFossilWithdrawal() { }
    }
    [Table("SeriesWaterResFossil")]
    internal class SeriesWaterResFossil : Series
    {
        public SeriesWaterResFossil() { }
    }
    [Table("SeriesWaterResGroundAfrica")]
    internal class SeriesWaterResGroundAfrica : Series
    {
        public SeriesWaterResGroundAfrica() { }
    }
    [Table("SeriesWastewaterProduced")]
    internal class SeriesWastewaterProduced : Series
    {
        public SeriesWastewaterProduced() { }
    }
    [Table("SeriesWasterwaterTreated")]
    internal class SeriesWasterwaterTreated : Series
    {
        public SeriesWasterwaterTreated() { }
    }
    [Table("SeriesWastewaterTreatedReused")]
    internal class SeriesWastewaterTreatedReused : Series
    {
        public SeriesWastewaterTreatedReused() { }
    }
    [Table("SeriesWaterResTotalExploit")]
    internal class SeriesWaterResTotalExploit : Series
    {
        public SeriesWaterResTotalExploit() { }
    }
    [Table("SeriesWaterResTotalRenew")]
    internal class SeriesWaterResTotalRenew : Series
    {
        public SeriesWaterResTotalRenew() { }
    }
    [Table("SeriesWaterResOverlap")]
    internal class SeriesWaterResOverlap : Series
    {
        public SeriesWaterResOverlap() { }
    }
    [Table("SeriesWaterDesalinated")]
    internal class SeriesWaterDesalinated : Series
    {
        public SeriesWaterDesalinated() { }
    }
    /// <summary>
    /// SeriesWaterTotalWithdSources and SeriesWaterTotalWithdSector further down are two distinct
    /// tables. Writing a value through one class has no effect on the row read through the other.
    /// </summary>
    [Table("SeriesWaterTotalWithdSources")]
    internal class SeriesWaterTotalWithdSources : Series
    {
        public SeriesWaterTotalWithdSources() { }
    }
    /// <summary>
    /// This is the last of the five '%' cases: the table is SeriesLandIrActual%Equip and the class
    /// is SeriesLandIrActualEquip. The string must keep the '%' exactly for the mapping to reach
    /// the existing table.
    /// </summary>
    [Table("SeriesLandIrActual%Equip")]
    internal class SeriesLandIrActualEquip : Series
    {
        public SeriesLandIrActualEquip() { }
    }
    /// <summary>
    /// Like every class here, it adds no members. Its rows have exactly the properties Series
    /// declares, and an instance can be passed anywhere a Series is expected.
    /// </summary>
    [Table("SeriesWaterTotalWithdSector")]
    internal class SeriesWaterTotalWithdSector : Series
    {
        /// <summary>
        /// Because the class is internal, it can be named only by code in this assembly or in
        /// assemblies it grants access to. The public constructor does not widen that reach.
        /// </summary>
        public SeriesWaterTotalWithdSector() { }
    }
}
