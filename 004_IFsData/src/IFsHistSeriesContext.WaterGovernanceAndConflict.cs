/*
 * Declares, in one part of the partial EF Core context IFsHistSeriesContext, one typed DbSet
 * property for each series entity type. The series fall into groups: water and sanitation service
 * levels and costs, conflict probabilities, governance and social indices, drug use, violence, the
 * SF-prefixed event series, diplomacy, labor, and water withdrawals and resources. The file also
 * holds one NLog logger that every instance of the class shares. Each property is bound to exactly
 * one entity type, so code in any part of the class reaches a series by naming its property.
 * Nothing in this file adds behavior or requires calls in a set order. The class is internal, so
 * only code in the same assembly can use it.
 */
using Microsoft.EntityFrameworkCore;
using NLog;

#nullable disable

namespace IFs.Data
{
    internal partial class IFsHistSeriesContext : DbContext
    {
        /// <summary>
        /// The sets are protected, so only code inside this class (in any of its partial parts) or
        /// in a derived class can touch them. Callers elsewhere must go through the class's own
        /// members. Each property is virtual, so a derived context can override it. Because the
        /// file sets nullable annotations off, these uninitialized reference properties raise no
        /// nullable warnings at compile time.
        /// </summary>
        protected virtual DbSet<SeriesWSSJMPSanitationRuralLimited> SeriesWSSJMPSanitationRuralLimited { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationRuralBasic> SeriesWSSJMPSanitationRuralBasic { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationRuralSafelyManaged> SeriesWSSJMPSanitationRuralSafelyManaged { get; set; }
        /// <summary>
        /// The urban sanitation levels in this file run from OpenDefecation through SafelyManaged,
        /// five sets in all. The rural group above has three and the total group below has four.
        /// Each level is its own entity type, so code that picks a level at run time must map it to
        /// the matching property explicitly.
        /// </summary>
        protected virtual DbSet<SeriesWSSJMPSanitationUrbanOpenDefecation> SeriesWSSJMPSanitationUrbanOpenDefecation { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationUrbanUnimproved> SeriesWSSJMPSanitationUrbanUnimproved { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationUrbanLimited> SeriesWSSJMPSanitationUrbanLimited { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationUrbanBasic> SeriesWSSJMPSanitationUrbanBasic { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationUrbanSafelyManaged> SeriesWSSJMPSanitationUrbanSafelyManaged { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationTotalUnimproved> SeriesWSSJMPSanitationTotalUnimproved { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationTotalLimited> SeriesWSSJMPSanitationTotalLimited { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationTotalBasic> SeriesWSSJMPSanitationTotalBasic { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationTotalSafelyManaged> SeriesWSSJMPSanitationTotalSafelyManaged { get; set; }
        /// <summary>
        /// The water cost sets cover three supply kinds, Dugwell, TubewellBorehole and PipedOnPlot,
        /// for Rural and then Urban: six sets and no Total variant. Code walking them by area
        /// should expect the same three suffixes in both areas.
        /// </summary>
        protected virtual DbSet<SeriesWSSJMPWaterCostRuralDugwell> SeriesWSSJMPWaterCostRuralDugwell { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterCostRuralTubewellBorehole> SeriesWSSJMPWaterCostRuralTubewellBorehole { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterCostRuralPipedOnPlot> SeriesWSSJMPWaterCostRuralPipedOnPlot { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterCostUrbanDugwell> SeriesWSSJMPWaterCostUrbanDugwell { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterCostUrbanTubewellBorehole> SeriesWSSJMPWaterCostUrbanTubewellBorehole { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterCostUrbanPipedOnPlot> SeriesWSSJMPWaterCostUrbanPipedOnPlot { get; set; }
        /// <summary>
        /// The sanitation cost kinds differ between areas: rural has five and urban has four, and
        /// only WetPitLatrine appears in both. A loop over both areas therefore cannot build one
        /// name from the other by swapping Rural for Urban.
        /// </summary>
        protected virtual DbSet<SeriesWSSJMPSanitationCostRuralUnimprovedPitLatrine> SeriesWSSJMPSanitationCostRuralUnimprovedPitLatrine { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationCostRuralDryPitLatrine> SeriesWSSJMPSanitationCostRuralDryPitLatrine { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationCostRuralWetPitLatrine> SeriesWSSJMPSanitationCostRuralWetPitLatrine { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationCostRuralPitLatrineWithFSM> SeriesWSSJMPSanitationCostRuralPitLatrineWithFSM { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationCostRuralPitLatrineWST> SeriesWSSJMPSanitationCostRuralPitLatrineWST { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationCostUrbanWetPitLatrine> SeriesWSSJMPSanitationCostUrbanWetPitLatrine { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationCostUrbanLatrineWithSepticTank> SeriesWSSJMPSanitationCostUrbanLatrineWithSepticTank { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationCostUrbanSepticTankWithFSM> SeriesWSSJMPSanitationCostUrbanSepticTankWithFSM { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationCostUrbanSewerageWithTreatment> SeriesWSSJMPSanitationCostUrbanSewerageWithTreatment { get; set; }
        /// <summary>
        /// The safely managed water components OnPremise, AsNeeded and NotContam repeat for Rural,
        /// Urban and Total, giving nine sets grouped by area. For example, the urban AsNeeded set
        /// is SeriesWSSJMPWaterUrbanSMAsNeeded.
        /// </summary>
        protected virtual DbSet<SeriesWSSJMPWaterRuralSMOnPremise> SeriesWSSJMPWaterRuralSMOnPremise { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterRuralSMAsNeeded> SeriesWSSJMPWaterRuralSMAsNeeded { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterRuralSMNotContam> SeriesWSSJMPWaterRuralSMNotContam { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterUrbanSMOnPremise> SeriesWSSJMPWaterUrbanSMOnPremise { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterUrbanSMAsNeeded> SeriesWSSJMPWaterUrbanSMAsNeeded { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterUrbanSMNotContam> SeriesWSSJMPWaterUrbanSMNotContam { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterTotalSMOnPremise> SeriesWSSJMPWaterTotalSMOnPremise { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterTotalSMAsNeeded> SeriesWSSJMPWaterTotalSMAsNeeded { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterTotalSMNotContam> SeriesWSSJMPWaterTotalSMNotContam { get; set; }
        /// <summary>
        /// Piped exists only for Rural and Urban, while AtLeastBasic water has all three areas. A
        /// Total lookup on Piped has no property to land on.
        /// </summary>
        protected virtual DbSet<SeriesWSSJMPWaterRuralPiped> SeriesWSSJMPWaterRuralPiped { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterUrbanPiped> SeriesWSSJMPWaterUrbanPiped { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterRuralAtLeastBasic> SeriesWSSJMPWaterRuralAtLeastBasic { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterUrbanAtLeastBasic> SeriesWSSJMPWaterUrbanAtLeastBasic { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterTotalAtLeastBasic> SeriesWSSJMPWaterTotalAtLeastBasic { get; set; }
        /// <summary>
        /// The sanitation safely managed components DisposedInSitu, EmpTreated and
        /// WastewaterTreated follow the same area-then-component layout as the water components
        /// above: three areas by three parts, nine sets.
        /// </summary>
        protected virtual DbSet<SeriesWSSJMPSanitationRuralSMDisposedInSitu> SeriesWSSJMPSanitationRuralSMDisposedInSitu { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationRuralSMEmpTreated> SeriesWSSJMPSanitationRuralSMEmpTreated { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationRuralSMWastewaterTreated> SeriesWSSJMPSanitationRuralSMWastewaterTreated { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationUrbanSMDisposedInSitu> SeriesWSSJMPSanitationUrbanSMDisposedInSitu { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationUrbanSMEmpTreated> SeriesWSSJMPSanitationUrbanSMEmpTreated { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationUrbanSMWastewaterTreated> SeriesWSSJMPSanitationUrbanSMWastewaterTreated { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationTotalSMDisposedInSitu> SeriesWSSJMPSanitationTotalSMDisposedInSitu { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationTotalSMEmpTreated> SeriesWSSJMPSanitationTotalSMEmpTreated { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationTotalSMWastewaterTreated> SeriesWSSJMPSanitationTotalSMWastewaterTreated { get; set; }
        /// <summary>
        /// AtLeastBasic sanitation repeats the Rural, Urban and Total triple, matching the
        /// AtLeastBasic water sets above.
        /// </summary>
        protected virtual DbSet<SeriesWSSJMPSanitationRuralAtLeastBasic> SeriesWSSJMPSanitationRuralAtLeastBasic { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationUrbanAtLeastBasic> SeriesWSSJMPSanitationUrbanAtLeastBasic { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationTotalAtLeastBasic> SeriesWSSJMPSanitationTotalAtLeastBasic { get; set; }
        /// <summary>
        /// The five SSP variants are separate types with no shared indexer here. Code choosing a
        /// variant by number must map each value itself; for example, 3 selects
        /// SeriesConflictProbHegreSSP3, and a value outside 1 to 5 has no set.
        /// </summary>
        protected virtual DbSet<SeriesConflictProbHegreSSP1> SeriesConflictProbHegreSSP1 { get; set; }
        protected virtual DbSet<SeriesConflictProbHegreSSP2> SeriesConflictProbHegreSSP2 { get; set; }
        protected virtual DbSet<SeriesConflictProbHegreSSP3> SeriesConflictProbHegreSSP3 { get; set; }
        protected virtual DbSet<SeriesConflictProbHegreSSP4> SeriesConflictProbHegreSSP4 { get; set; }
        protected virtual DbSet<SeriesConflictProbHegreSSP5> SeriesConflictProbHegreSSP5 { get; set; }
        /// <summary>
        /// Each governance and social index has its own standalone set. SeriesCorruptionCPINew and
        /// SeriesCorruption are distinct types, so reading or changing one never touches the other.
        /// </summary>
        protected virtual DbSet<SeriesCorruptionCPINew> SeriesCorruptionCPINew { get; set; }
        protected virtual DbSet<SeriesGenIneqInd> SeriesGenIneqInd { get; set; }
        protected virtual DbSet<SeriesFreedom> SeriesFreedom { get; set; }
        protected virtual DbSet<SeriesFreedomEcon> SeriesFreedomEcon { get; set; }
        protected virtual DbSet<SeriesCorruption> SeriesCorruption { get; set; }
        protected virtual DbSet<SeriesGovWBDoingBusinessCostofStarting> SeriesGovWBDoingBusinessCostofStarting { get; set; }
        protected virtual DbSet<SeriesGovBusinessRegulationIndex> SeriesGovBusinessRegulationIndex { get; set; }
        /// <summary>
        /// PolityDemoc and PolityAutoc are kept as two independent sets. Nothing in this file
        /// combines them into a single value.
        /// </summary>
        protected virtual DbSet<SeriesPolityDemoc> SeriesPolityDemoc { get; set; }
        protected virtual DbSet<SeriesPolityAutoc> SeriesPolityAutoc { get; set; }
        protected virtual DbSet<SeriesPolyarchy> SeriesPolyarchy { get; set; }
        protected virtual DbSet<SeriesGEM> SeriesGEM { get; set; }
        /// <summary>
        /// Ethnic1 and Ethnic2 are separate types, so each must be queried through its own
        /// property.
        /// </summary>
        protected virtual DbSet<SeriesEthnic1> SeriesEthnic1 { get; set; }
        protected virtual DbSet<SeriesEthnic2> SeriesEthnic2 { get; set; }
        protected virtual DbSet<SeriesICTInternetPop> SeriesICTInternetPop { get; set; }
        protected virtual DbSet<SeriesPoliticalEmbeddCOWJDM> SeriesPoliticalEmbeddCOWJDM { get; set; }
        /// <summary>
        /// The drug sets come in three families: Rate sets, IHME sets and RegAvg sets. Sets for
        /// youth bulge, health spending, consumption and older population are interleaved with
        /// them. Declaration order carries no meaning, because callers reach each set only by name.
        /// The IHME opioid set is named SeriesDrOpiodPrevIHME and must be referenced with exactly
        /// that spelling.
        /// </summary>
        protected virtual DbSet<SeriesDrugPrevalenceRateAmphetamines> SeriesDrugPrevalenceRateAmphetamines { get; set; }
        protected virtual DbSet<SeriesPopYouthBulgeBy15> SeriesPopYouthBulgeBy15 { get; set; }
        protected virtual DbSet<SeriesDrugPrevalenceRateCocaine> SeriesDrugPrevalenceRateCocaine { get; set; }
        protected virtual DbSet<SeriesHealthExpendofGDPForDM> SeriesHealthExpendofGDPForDM { get; set; }
        protected virtual DbSet<SeriesDrugPrevalenceRateOpiates> SeriesDrugPrevalenceRateOpiates { get; set; }
        protected virtual DbSet<SeriesConsumptionperCapitaDM> SeriesConsumptionperCapitaDM { get; set; }
        protected virtual DbSet<SeriesDrugPrevalenceRatePrescriptionOpioids> SeriesDrugPrevalenceRatePrescriptionOpioids { get; set; }
        protected virtual DbSet<SeriesDrugPrevalenceAmphetaminesIHME> SeriesDrugPrevalenceAmphetaminesIHME { get; set; }
        protected virtual DbSet<SeriesDrugPrevalenceCocaineIHME> SeriesDrugPrevalenceCocaineIHME { get; set; }
        protected virtual DbSet<SeriesDrOpiodPrevIHME> SeriesDrOpiodPrevIHME { get; set; }
        protected virtual DbSet<SeriesDrugPrevAmphetamineRegAvg> SeriesDrugPrevAmphetamineRegAvg { get; set; }
        protected virtual DbSet<SeriesDrugPrevCocaineRegAvg> SeriesDrugPrevCocaineRegAvg { get; set; }
        protected virtual DbSet<SeriesDrugPrevOpiateRegAvg> SeriesDrugPrevOpiateRegAvg { get; set; }
        protected virtual DbSet<SeriesDrugPrevPresOpRegAvg> SeriesDrugPrevPresOpRegAvg { get; set; }
        protected virtual DbSet<SeriesPopulation65PlusMill> SeriesPopulation65PlusMill { get; set; }
        /// <summary>
        /// The violence component sets and SeriesSocietalViolenceDeathsTotal are stored side by
        /// side. Nothing in this file ties the total to its parts, so updating a component leaves
        /// the total unchanged.
        /// </summary>
        protected virtual DbSet<SeriesViolenceSelfHarm> SeriesViolenceSelfHarm { get; set; }
        protected virtual DbSet<SeriesViolencePoliticalPoliceExecution> SeriesViolencePoliticalPoliceExecution { get; set; }
        protected virtual DbSet<SeriesViolenceInterpersonWomenChild> SeriesViolenceInterpersonWomenChild { get; set; }
        protected virtual DbSet<SeriesViolenceInterpersonOther> SeriesViolenceInterpersonOther { get; set; }
        protected virtual DbSet<SeriesViolenceInterpersonWomenAdult> SeriesViolenceInterpersonWomenAdult { get; set; }
        protected virtual DbSet<SeriesViolenceInterpersonChild> SeriesViolenceInterpersonChild { get; set; }
        protected virtual DbSet<SeriesSocietalViolenceDeathsTotal> SeriesSocietalViolenceDeathsTotal { get; set; }
        protected virtual DbSet<SeriesViolencePoliticalConflictTerror> SeriesViolencePoliticalConflictTerror { get; set; }
        /// <summary>
        /// NPOW and EUMembership are standalone series with no related sets in this group.
        /// </summary>
        protected virtual DbSet<SeriesNPOW> SeriesNPOW { get; set; }
        protected virtual DbSet<SeriesEUMembership> SeriesEUMembership { get; set; }
        /// <summary>
        /// These two sets do not share the SeriesSFPITF prefix. Code that filters properties by
        /// that prefix would skip SeriesSFUCDPConsolidatedEv and SeriesExoSFINTLWARALL.
        /// </summary>
        protected virtual DbSet<SeriesSFUCDPConsolidatedEv> SeriesSFUCDPConsolidatedEv { get; set; }
        protected virtual DbSet<SeriesExoSFINTLWARALL> SeriesExoSFINTLWARALL { get; set; }
        /// <summary>
        /// The Ev and Mag sets come in pairs for EthnicWar, Genocide, RegTran, RevolWar and
        /// Consolidated. InternalWar has only its Ev set in this span, so pairing code must allow
        /// for a missing Mag.
        /// </summary>
        protected virtual DbSet<SeriesSFPITFEthnicWarEv> SeriesSFPITFEthnicWarEv { get; set; }
        protected virtual DbSet<SeriesSFPITFInternalWarEv> SeriesSFPITFInternalWarEv { get; set; }
        protected virtual DbSet<SeriesSFPITFGenocideMag> SeriesSFPITFGenocideMag { get; set; }
        protected virtual DbSet<SeriesSFPITFGenocideEv> SeriesSFPITFGenocideEv { get; set; }
        protected virtual DbSet<SeriesSFPITFRegTranMag> SeriesSFPITFRegTranMag { get; set; }
        protected virtual DbSet<SeriesSFPITFRegTranEv> SeriesSFPITFRegTranEv { get; set; }
        protected virtual DbSet<SeriesSFPITFRevolWarMag> SeriesSFPITFRevolWarMag { get; set; }
        protected virtual DbSet<SeriesSFPITFRevolWarEv> SeriesSFPITFRevolWarEv { get; set; }
        protected virtual DbSet<SeriesSFPITFEthnicWarMag> SeriesSFPITFEthnicWarMag { get; set; }
        protected virtual DbSet<SeriesSFPITFConsolidatedMag> SeriesSFPITFConsolidatedMag { get; set; }
        protected virtual DbSet<SeriesSFPITFConsolidatedEv> SeriesSFPITFConsolidatedEv { get; set; }
        /// <summary>
        /// These nine sets form a grid of three measures (EvProb, Y1Prob and MagAvg), each given
        /// for InternalWar, DomInstability and Consolidated in that order. The Y1Prob set for
        /// DomInstability, for example, is on the middle line of its block.
        /// </summary>
        protected virtual DbSet<SeriesSFPITFInternalWarEvProb> SeriesSFPITFInternalWarEvProb { get; set; }
        protected virtual DbSet<SeriesSFPITFDomInstabilityEvProb> SeriesSFPITFDomInstabilityEvProb { get; set; }
        protected virtual DbSet<SeriesSFPITFConsolidatedEvProb> SeriesSFPITFConsolidatedEvProb { get; set; }
        protected virtual DbSet<SeriesSFPITFInternalWarY1Prob> SeriesSFPITFInternalWarY1Prob { get; set; }
        protected virtual DbSet<SeriesSFPITFDomInstabilityY1Prob> SeriesSFPITFDomInstabilityY1Prob { get; set; }
        protected virtual DbSet<SeriesSFPITFConsolidatedY1Prob> SeriesSFPITFConsolidatedY1Prob { get; set; }
        protected virtual DbSet<SeriesSFPITFInternalWarMagAvg> SeriesSFPITFInternalWarMagAvg { get; set; }
        protected virtual DbSet<SeriesSFPITFDomInstabilityMagAvg> SeriesSFPITFDomInstabilityMagAvg { get; set; }
        protected virtual DbSet<SeriesSFPITFConsolidatedMagAvg> SeriesSFPITFConsolidatedMagAvg { get; set; }
        /// <summary>
        /// The diplomacy base sets EmbassyOut, IGOWeightedTotal and TreatyWeightedSign1Rat2 have
        /// name-matched Max sets further down. The HTC and INGO sets are interleaved between them,
        /// so position does not show which sets pair.
        /// </summary>
        protected virtual DbSet<SeriesDiploEmbassyOut> SeriesDiploEmbassyOut { get; set; }
        protected virtual DbSet<SeriesDiploIGOWeightedTotal> SeriesDiploIGOWeightedTotal { get; set; }
        protected virtual DbSet<SeriesDiploTreatyWeightedSign1Rat2> SeriesDiploTreatyWeightedSign1Rat2 { get; set; }
        protected virtual DbSet<SeriesDiploINGOProgrammatic> SeriesDiploINGOProgrammatic { get; set; }
        protected virtual DbSet<SeriesDiploDistanceToEurope> SeriesDiploDistanceToEurope { get; set; }
        protected virtual DbSet<SeriesHTCtpi> SeriesHTCtpi { get; set; }
        protected virtual DbSet<SeriesHTCgri> SeriesHTCgri { get; set; }
        protected virtual DbSet<SeriesDiploINGOAdvocacy> SeriesDiploINGOAdvocacy { get; set; }
        /// <summary>
        /// Each Max set is its own type, separate from its base set. Writing a base series leaves
        /// its Max counterpart untouched.
        /// </summary>
        protected virtual DbSet<SeriesDiploEmbassyMaxGlobal> SeriesDiploEmbassyMaxGlobal { get; set; }
        protected virtual DbSet<SeriesDiploIGOWeightMax> SeriesDiploIGOWeightMax { get; set; }
        protected virtual DbSet<SeriesDiploTreatyWeightedSign1Rat2Max> SeriesDiploTreatyWeightedSign1Rat2Max { get; set; }
        /// <summary>
        /// The two labor sector sets and CulExComDum are standalone. This file has no Total across
        /// sectors.
        /// </summary>
        protected virtual DbSet<SeriesLaborSecIndTot> SeriesLaborSecIndTot { get; set; }
        protected virtual DbSet<SeriesLaborSecSerTot> SeriesLaborSecSerTot { get; set; }
        protected virtual DbSet<SeriesCulExComDum> SeriesCulExComDum { get; set; }
        /// <summary>
        /// Withdrawals by sector (Municipal, Industrial, Agriculture) are held apart from
        /// SeriesWaterTotalWithdSector further down. Nothing here derives the total from the three
        /// parts.
        /// </summary>
        protected virtual DbSet<SeriesWaterwithdMunicipal> SeriesWaterwithdMunicipal { get; set; }
        protected virtual DbSet<SeriesWaterwithdIndustrial> SeriesWaterwithdIndustrial { get; set; }
        protected virtual DbSet<SeriesWaterwithdAgriculture> SeriesWaterwithdAgriculture { get; set; }
        /// <summary>
        /// Renewable resources and exploitable resources each split into Surface and Ground.
        /// SeriesWaterResTotalRenew, SeriesWaterResTotalExploit and SeriesWaterResOverlap are
        /// stored as their own sets rather than computed from these.
        /// </summary>
        protected virtual DbSet<SeriesWaterResTotalRenewSurface> SeriesWaterResTotalRenewSurface { get; set; }
        protected virtual DbSet<SeriesWaterResTotalRenewGround> SeriesWaterResTotalRenewGround { get; set; }
        protected virtual DbSet<SeriesWaterResExploitSurface> SeriesWaterResExploitSurface { get; set; }
        protected virtual DbSet<SeriesWaterResExploitGround> SeriesWaterResExploitGround { get; set; }
        protected virtual DbSet<SeriesWaterSurfaceWithD> SeriesWaterSurfaceWithD { get; set; }
        protected virtual DbSet<SeriesWaterGroundWithD> SeriesWaterGroundWithD { get; set; }
        protected virtual DbSet<SeriesWaterFossilWithdrawal> SeriesWaterFossilWithdrawal { get; set; }
        protected virtual DbSet<SeriesWaterResFossil> SeriesWaterResFossil { get; set; }
        protected virtual DbSet<SeriesWaterResGroundAfrica> SeriesWaterResGroundAfrica { get; set; }
        /// <summary>
        /// The wastewater sets cover Produced, Treated and TreatedReused. The Treated set's
        /// property and type are spelled SeriesWasterwaterTreated, and every reference must use
        /// that exact spelling.
        /// </summary>
        protected virtual DbSet<SeriesWastewaterProduced> SeriesWastewaterProduced { get; set; }
        protected virtual DbSet<SeriesWasterwaterTreated> SeriesWasterwaterTreated { get; set; }
        protected virtual DbSet<SeriesWastewaterTreatedReused> SeriesWastewaterTreatedReused { get; set; }
        protected virtual DbSet<SeriesWaterResTotalExploit> SeriesWaterResTotalExploit { get; set; }
        protected virtual DbSet<SeriesWaterResTotalRenew> SeriesWaterResTotalRenew { get; set; }
        protected virtual DbSet<SeriesWaterResOverlap> SeriesWaterResOverlap { get; set; }
        protected virtual DbSet<SeriesWaterDesalinated> SeriesWaterDesalinated { get; set; }
        /// <summary>
        /// Withdrawals are totaled two ways, by source here and by sector two lines down, as two
        /// independent sets. The irrigated land set sits between them but is not part of either
        /// total.
        /// </summary>
        protected virtual DbSet<SeriesWaterTotalWithdSources> SeriesWaterTotalWithdSources { get; set; }
        protected virtual DbSet<SeriesLandIrActualEquip> SeriesLandIrActualEquip { get; set; }
        protected virtual DbSet<SeriesWaterTotalWithdSector> SeriesWaterTotalWithdSector { get; set; }
        /// <summary>
        /// The logger is static, so it is created once for the class and shared by every instance.
        /// Being private, it is reachable from code in all partial parts of this class but nowhere
        /// else. GetCurrentClassLogger names it after the class that declares it.
        /// </summary>
        private static Logger _logger = LogManager.GetCurrentClassLogger();

    }
}
