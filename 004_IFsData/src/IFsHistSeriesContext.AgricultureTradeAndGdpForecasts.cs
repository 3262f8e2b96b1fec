/*
 * Adds entity sets to the IFsHistSeriesContext, one for each historical or forecast series type:
 * fish, crop and meat production, trade and supply series, water and vehicle series, and a long
 * run of GDP and investment forecasts. Every member is a protected virtual DbSet auto-property
 * whose name is identical to its entity type, so a set can be found by its type name alone. The
 * class is partial, so these properties are compiled into the same context type as its other parts
 * and share one instance, model and change tracker with them. Because the sets are protected, only
 * the context itself or a type derived from it can reach them directly. Declaring them virtual
 * lets a derived type override any single set.
 */
using Microsoft.EntityFrameworkCore;

namespace IFs.Data
{
    internal partial class IFsHistSeriesContext : DbContext
    {
        /// <summary>
        /// This production run holds four sets: AqPlants, BodyOil, LiverOil and Meal. These are the
        /// same four names that close each of the import, export and domestic supply runs below.
        /// Queries that join production with trade for one of these products can therefore pair
        /// sets by swapping only the word between SeriesAgFish and the category.
        /// </summary>
        protected virtual DbSet<SeriesAgFishProdAqPlantsFAO> SeriesAgFishProdAqPlantsFAO { get; set; }
        protected virtual DbSet<SeriesAgFishProdBodyOilFAO> SeriesAgFishProdBodyOilFAO { get; set; }
        protected virtual DbSet<SeriesAgFishProdLiverOilFAO> SeriesAgFishProdLiverOilFAO { get; set; }
        protected virtual DbSet<SeriesAgFishProdMealFAO> SeriesAgFishProdMealFAO { get; set; }
        /// <summary>
        /// Imports list twelve categories in a fixed order: Cephalopods, Crustaceans, Demersal,
        /// Freshwater, Marine, Molluscs, Pelagic, AqAnimals, AqPlants, BodyOil, LiverOil, Meal. The
        /// export and domestic supply runs repeat this exact order. Keeping the three runs parallel
        /// means a category added to one needs a matching property, with a matching entity type, in
        /// the other two at the same position.
        /// </summary>
        protected virtual DbSet<SeriesAgFishImportsCephalopodsFAO> SeriesAgFishImportsCephalopodsFAO { get; set; }
        protected virtual DbSet<SeriesAgFishImportsCrustaceansFAO> SeriesAgFishImportsCrustaceansFAO { get; set; }
        protected virtual DbSet<SeriesAgFishImportsDemersalFAO> SeriesAgFishImportsDemersalFAO { get; set; }
        protected virtual DbSet<SeriesAgFishImportsFreshwaterFAO> SeriesAgFishImportsFreshwaterFAO { get; set; }
        protected virtual DbSet<SeriesAgFishImportsMarineFAO> SeriesAgFishImportsMarineFAO { get; set; }
        protected virtual DbSet<SeriesAgFishImportsMolluscsFAO> SeriesAgFishImportsMolluscsFAO { get; set; }
        protected virtual DbSet<SeriesAgFishImportsPelagicFAO> SeriesAgFishImportsPelagicFAO { get; set; }
        protected virtual DbSet<SeriesAgFishImportsAqAnimalsFAO> SeriesAgFishImportsAqAnimalsFAO { get; set; }
        protected virtual DbSet<SeriesAgFishImportsAqPlantsFAO> SeriesAgFishImportsAqPlantsFAO { get; set; }
        protected virtual DbSet<SeriesAgFishImportsBodyOilFAO> SeriesAgFishImportsBodyOilFAO { get; set; }
        protected virtual DbSet<SeriesAgFishImportsLiverOilFAO> SeriesAgFishImportsLiverOilFAO { get; set; }
        protected virtual DbSet<SeriesAgFishImportsMealFAO> SeriesAgFishImportsMealFAO { get; set; }
        /// <summary>
        /// Exports mirror the imports run one for one, with the same twelve categories and the same
        /// FAO suffix. For example, SeriesAgFishImportsMarineFAO pairs with
        /// SeriesAgFishExportsMarineFAO, and the names differ only in Imports versus Exports.
        /// </summary>
        protected virtual DbSet<SeriesAgFishExportsCephalopodsFAO> SeriesAgFishExportsCephalopodsFAO { get; set; }
        protected virtual DbSet<SeriesAgFishExportsCrustaceansFAO> SeriesAgFishExportsCrustaceansFAO { get; set; }
        protected virtual DbSet<SeriesAgFishExportsDemersalFAO> SeriesAgFishExportsDemersalFAO { get; set; }
        protected virtual DbSet<SeriesAgFishExportsFreshwaterFAO> SeriesAgFishExportsFreshwaterFAO { get; set; }
        protected virtual DbSet<SeriesAgFishExportsMarineFAO> SeriesAgFishExportsMarineFAO { get; set; }
        protected virtual DbSet<SeriesAgFishExportsMolluscsFAO> SeriesAgFishExportsMolluscsFAO { get; set; }
        protected virtual DbSet<SeriesAgFishExportsPelagicFAO> SeriesAgFishExportsPelagicFAO { get; set; }
        protected virtual DbSet<SeriesAgFishExportsAqAnimalsFAO> SeriesAgFishExportsAqAnimalsFAO { get; set; }
        protected virtual DbSet<SeriesAgFishExportsAqPlantsFAO> SeriesAgFishExportsAqPlantsFAO { get; set; }
        protected virtual DbSet<SeriesAgFishExportsBodyOilFAO> SeriesAgFishExportsBodyOilFAO { get; set; }
        protected virtual DbSet<SeriesAgFishExportsLiverOilFAO> SeriesAgFishExportsLiverOilFAO { get; set; }
        protected virtual DbSet<SeriesAgFishExportsMealFAO> SeriesAgFishExportsMealFAO { get; set; }
        /// <summary>
        /// Domestic supply completes the import, export and supply trio for the same twelve
        /// categories. For each fish category, all three runs end in FAO, so the suffix alone does
        /// not tell them apart; the word after SeriesAgFish does.
        /// </summary>
        protected virtual DbSet<SeriesAgFishDomesticSupplyCephalopodsFAO> SeriesAgFishDomesticSupplyCephalopodsFAO { get; set; }
        protected virtual DbSet<SeriesAgFishDomesticSupplyCrustaceansFAO> SeriesAgFishDomesticSupplyCrustaceansFAO { get; set; }
        protected virtual DbSet<SeriesAgFishDomesticSupplyDemersalFAO> SeriesAgFishDomesticSupplyDemersalFAO { get; set; }
        protected virtual DbSet<SeriesAgFishDomesticSupplyFreshwaterFAO> SeriesAgFishDomesticSupplyFreshwaterFAO { get; set; }
        protected virtual DbSet<SeriesAgFishDomesticSupplyMarineFAO> SeriesAgFishDomesticSupplyMarineFAO { get; set; }
        protected virtual DbSet<SeriesAgFishDomesticSupplyMolluscsFAO> SeriesAgFishDomesticSupplyMolluscsFAO { get; set; }
        protected virtual DbSet<SeriesAgFishDomesticSupplyPelagicFAO> SeriesAgFishDomesticSupplyPelagicFAO { get; set; }
        protected virtual DbSet<SeriesAgFishDomesticSupplyAqAnimalsFAO> SeriesAgFishDomesticSupplyAqAnimalsFAO { get; set; }
        protected virtual DbSet<SeriesAgFishDomesticSupplyAqPlantsFAO> SeriesAgFishDomesticSupplyAqPlantsFAO { get; set; }
        protected virtual DbSet<SeriesAgFishDomesticSupplyBodyOilFAO> SeriesAgFishDomesticSupplyBodyOilFAO { get; set; }
        protected virtual DbSet<SeriesAgFishDomesticSupplyLiverOilFAO> SeriesAgFishDomesticSupplyLiverOilFAO { get; set; }
        protected virtual DbSet<SeriesAgFishDomesticSupplyMealFAO> SeriesAgFishDomesticSupplyMealFAO { get; set; }
        /// <summary>
        /// The FSJ sets cover nine categories: the first nine of the twelve above, from Cephalopods
        /// through AqPlants. They have no BodyOil, LiverOil or Meal entry. Sets from this run and
        /// the FAO runs cannot be paired for those three products.
        /// </summary>
        protected virtual DbSet<SeriesAgFishAquaProdCephalopodsFSJ> SeriesAgFishAquaProdCephalopodsFSJ { get; set; }
        protected virtual DbSet<SeriesAgFishAquaProdCrustaceansFSJ> SeriesAgFishAquaProdCrustaceansFSJ { get; set; }
        protected virtual DbSet<SeriesAgFishAquaProdDemersalFSJ> SeriesAgFishAquaProdDemersalFSJ { get; set; }
        protected virtual DbSet<SeriesAgFishAquaProdFreshwaterFSJ> SeriesAgFishAquaProdFreshwaterFSJ { get; set; }
        protected virtual DbSet<SeriesAgFishAquaProdMarineFSJ> SeriesAgFishAquaProdMarineFSJ { get; set; }
        protected virtual DbSet<SeriesAgFishAquaProdMolluscsFSJ> SeriesAgFishAquaProdMolluscsFSJ { get; set; }
        protected virtual DbSet<SeriesAgFishAquaProdPelagicFSJ> SeriesAgFishAquaProdPelagicFSJ { get; set; }
        protected virtual DbSet<SeriesAgFishAquaProdAqAnimalsFSJ> SeriesAgFishAquaProdAqAnimalsFSJ { get; set; }
        protected virtual DbSet<SeriesAgFishAquaProdAqPlantsFSJ> SeriesAgFishAquaProdAqPlantsFSJ { get; set; }
        /// <summary>
        /// Catch production repeats the nine FSJ categories in the same order as aquaculture
        /// production. SeriesAgFishAquaProdMarineFSJ and SeriesAgFishCatchProdMarineFSJ, for
        /// example, line up by category, so the two runs can be combined category by category.
        /// </summary>
        protected virtual DbSet<SeriesAgFishCatchProdCephalopodsFSJ> SeriesAgFishCatchProdCephalopodsFSJ { get; set; }
        protected virtual DbSet<SeriesAgFishCatchProdCrustaceansFSJ> SeriesAgFishCatchProdCrustaceansFSJ { get; set; }
        protected virtual DbSet<SeriesAgFishCatchProdDemersalFSJ> SeriesAgFishCatchProdDemersalFSJ { get; set; }
        protected virtual DbSet<SeriesAgFishCatchProdFreshwaterFSJ> SeriesAgFishCatchProdFreshwaterFSJ { get; set; }
        protected virtual DbSet<SeriesAgFishCatchProdMarineFSJ> SeriesAgFishCatchProdMarineFSJ { get; set; }
        protected virtual DbSet<SeriesAgFishCatchProdMolluscsFSJ> SeriesAgFishCatchProdMolluscsFSJ { get; set; }
        protected virtual DbSet<SeriesAgFishCatchProdPelagicFSJ> SeriesAgFishCatchProdPelagicFSJ { get; set; }
        protected virtual DbSet<SeriesAgFishCatchProdAqAnimalsFSJ> SeriesAgFishCatchProdAqAnimalsFSJ { get; set; }
        protected virtual DbSet<SeriesAgFishCatchProdAqPlantsFSJ> SeriesAgFishCatchProdAqPlantsFSJ { get; set; }
        /// <summary>
        /// Crop production starts with one FAO-suffixed set, followed by five product-group sets
        /// without a suffix. Identifiers in C# are case-sensitive. Code that names these sets must
        /// copy the exact casing, for example AG in SeriesAGCropProductionFAO but Ag in
        /// SeriesAgProdCereals.
        /// </summary>
        protected virtual DbSet<SeriesAGCropProductionFAO> SeriesAGCropProductionFAO { get; set; }
        protected virtual DbSet<SeriesAgProdCereals> SeriesAgProdCereals { get; set; }
        protected virtual DbSet<SeriesAgProdRootsTub> SeriesAgProdRootsTub { get; set; }
        protected virtual DbSet<SeriesAgProdPulses> SeriesAgProdPulses { get; set; }
        protected virtual DbSet<SeriesAgProdVegMel> SeriesAgProdVegMel { get; set; }
        protected virtual DbSet<SeriesAgProdFruitsExclMelons> SeriesAgProdFruitsExclMelons { get; set; }
        /// <summary>
        /// The meat run holds SeriesAGMeatProductionFAO and SeriesAGProdMeat as two separate sets
        /// with distinct entity types, so reading one never returns the rows of the other. They are
        /// followed by five sets for Bovine, MeatOther, MuttonandGoat, Pigmeat and Poultry, each
        /// ending in ProductionFAO.
        /// </summary>
        protected virtual DbSet<SeriesAGMeatProductionFAO> SeriesAGMeatProductionFAO { get; set; }
        protected virtual DbSet<SeriesAGProdMeat> SeriesAGProdMeat { get; set; }
        protected virtual DbSet<SeriesAGBovineMeatProductionFAO> SeriesAGBovineMeatProductionFAO { get; set; }
        protected virtual DbSet<SeriesAGMeatOtherProductionFAO> SeriesAGMeatOtherProductionFAO { get; set; }
        protected virtual DbSet<SeriesAGMuttonandGoatMeatProductionFAO> SeriesAGMuttonandGoatMeatProductionFAO { get; set; }
        protected virtual DbSet<SeriesAGPigmeatProductionFAO> SeriesAGPigmeatProductionFAO { get; set; }
        protected virtual DbSet<SeriesAGPoultryMeatProductionFAO> SeriesAGPoultryMeatProductionFAO { get; set; }
        /// <summary>
        /// Crop trade begins with an FAO-suffixed import set and export set. Three groups follow,
        /// Cereals, Pulses and FruVeg, listed first with the Im suffix and then again in the same
        /// order with the Ex suffix. So the import set for a group sits three lines above its
        /// export set.
        /// </summary>
        protected virtual DbSet<SeriesAGCropImportsFAO> SeriesAGCropImportsFAO { get; set; }
        protected virtual DbSet<SeriesAGCropExportsFAO> SeriesAGCropExportsFAO { get; set; }
        protected virtual DbSet<SeriesAGCerealsIm> SeriesAGCerealsIm { get; set; }
        protected virtual DbSet<SeriesAGPulsesIm> SeriesAGPulsesIm { get; set; }
        protected virtual DbSet<SeriesAGFruVegIm> SeriesAGFruVegIm { get; set; }
        protected virtual DbSet<SeriesAGCerealsEx> SeriesAGCerealsEx { get; set; }
        protected virtual DbSet<SeriesAGPulsesEx> SeriesAGPulsesEx { get; set; }
        protected virtual DbSet<SeriesAGFruVegEx> SeriesAGFruVegEx { get; set; }
        /// <summary>
        /// Meat trade follows the crop pattern. It has an FAO-suffixed import set and export set,
        /// then the short forms SeriesAGMeatIm and SeriesAGMeatEx, with no per-species trade sets.
        /// </summary>
        protected virtual DbSet<SeriesAGMeatImportsFAO> SeriesAGMeatImportsFAO { get; set; }
        protected virtual DbSet<SeriesAGMeatExportsFAO> SeriesAGMeatExportsFAO { get; set; }
        protected virtual DbSet<SeriesAGMeatIm> SeriesAGMeatIm { get; set; }
        protected virtual DbSet<SeriesAGMeatEx> SeriesAGMeatEx { get; set; }
        /// <summary>
        /// Domestic supply appears here only as one aggregate set each for crop and meat. Fish
        /// domestic supply is split by category in the twelve-set run above instead.
        /// </summary>
        protected virtual DbSet<SeriesAGCropDomesticSupplyFAO> SeriesAGCropDomesticSupplyFAO { get; set; }
        protected virtual DbSet<SeriesAGMeatDomesticSupplyFAO> SeriesAGMeatDomesticSupplyFAO { get; set; }
        /// <summary>
        /// The FAOTrade block gives each of crop, meat and fish four sets in the same order: import
        /// quantity, export quantity, import value relative to GDP, export value relative to GDP.
        /// That makes twelve sets in all. Casing differs inside the block: the crop and meat
        /// quantity sets start with SeriesAG, while their value sets start with SeriesAg.
        /// </summary>
        protected virtual DbSet<SeriesAGCropImportQuantityFAOTrade> SeriesAGCropImportQuantityFAOTrade { get; set; }
        protected virtual DbSet<SeriesAGCropExportQuantityFAOTrade> SeriesAGCropExportQuantityFAOTrade { get; set; }
        protected virtual DbSet<SeriesAgCropImportValueGDPFAOTrade> SeriesAgCropImportValueGDPFAOTrade { get; set; }
        protected virtual DbSet<SeriesAgCropExportValueGDPFAOTrade> SeriesAgCropExportValueGDPFAOTrade { get; set; }
        protected virtual DbSet<SeriesAGMeatImportQuantityFAOTrade> SeriesAGMeatImportQuantityFAOTrade { get; set; }
        protected virtual DbSet<SeriesAGMeatExportQuantityFAOTrade> SeriesAGMeatExportQuantityFAOTrade { get; set; }
        protected virtual DbSet<SeriesAgMeatImportValueGDPFAOTrade> SeriesAgMeatImportValueGDPFAOTrade { get; set; }
        protected virtual DbSet<SeriesAgMeatExportValueGDPFAOTrade> SeriesAgMeatExportValueGDPFAOTrade { get; set; }
        /// <summary>
        /// The fish FAOTrade sets use Ag casing in all four names, unlike the crop and meat
        /// quantity sets above. Code that builds these names from a commodity word and a measure
        /// must treat casing per commodity.
        /// </summary>
        protected virtual DbSet<SeriesAgFishImportQuantityFAOTrade> SeriesAgFishImportQuantityFAOTrade { get; set; }
        protected virtual DbSet<SeriesAgFishExportQuantityFAOTrade> SeriesAgFishExportQuantityFAOTrade { get; set; }
        protected virtual DbSet<SeriesAgFishImportValueGDPFAOTrade> SeriesAgFishImportValueGDPFAOTrade { get; set; }
        protected virtual DbSet<SeriesAgFishExportValueGDPFAOTrade> SeriesAgFishExportValueGDPFAOTrade { get; set; }
        /// <summary>
        /// SeriesWaterAnRenResources and SeriesWaterAnRenResourcesOld are separate sets with
        /// distinct entity types, so each is queried on its own. SeriesWaterAnWithdrawals follows
        /// as a single set with no Old counterpart.
        /// </summary>
        protected virtual DbSet<SeriesWaterAnRenResources> SeriesWaterAnRenResources { get; set; }
        protected virtual DbSet<SeriesWaterAnRenResourcesOld> SeriesWaterAnRenResourcesOld { get; set; }
        protected virtual DbSet<SeriesWaterAnWithdrawals> SeriesWaterAnWithdrawals { get; set; }
        /// <summary>
        /// A single vehicles set, the only one in this part whose name contains a number in place
        /// of a category word.
        /// </summary>
        protected virtual DbSet<SeriesVehiclesper1000> SeriesVehiclesper1000 { get; set; }
        /// <summary>
        /// Two sets with the Exo prefix, SeriesExoGDPPCP and SeriesExoGINIDOM, declared side by
        /// side.
        /// </summary>
        protected virtual DbSet<SeriesExoGDPPCP> SeriesExoGDPPCP { get; set; }
        protected virtual DbSet<SeriesExoGINIDOM> SeriesExoGINIDOM { get; set; }
        /// <summary>
        /// The IMAGE block has four scenario suffixes: LIFETP, TECHTP, REFTP and REF1P5C. For each
        /// suffix, a GDPPCP set is followed directly by an Investment set, giving eight sets in
        /// strictly alternating order.
        /// </summary>
        protected virtual DbSet<SeriesGDPPCPIMAGELIFETP> SeriesGDPPCPIMAGELIFETP { get; set; }
        protected virtual DbSet<SeriesInvestmentIMAGELIFETP> SeriesInvestmentIMAGELIFETP { get; set; }
        protected virtual DbSet<SeriesGDPPCPIMAGETECHTP> SeriesGDPPCPIMAGETECHTP { get; set; }
        protected virtual DbSet<SeriesInvestmentIMAGETECHTP> SeriesInvestmentIMAGETECHTP { get; set; }
        protected virtual DbSet<SeriesGDPPCPIMAGEREFTP> SeriesGDPPCPIMAGEREFTP { get; set; }
        protected virtual DbSet<SeriesInvestmentIMAGEREFTP> SeriesInvestmentIMAGEREFTP { get; set; }
        protected virtual DbSet<SeriesGDPPCPIMAGEREF1P5C> SeriesGDPPCPIMAGEREF1P5C { get; set; }
        protected virtual DbSet<SeriesInvestmentIMAGEREF1P5C> SeriesInvestmentIMAGEREF1P5C { get; set; }
        /// <summary>
        /// The conflict-adjusted forecasts run from SSP5 down to SSP1, and each SSP has a base set,
        /// then a Hi set, then a Lo set, giving fifteen sets. Every block below runs from SSP1 up
        /// to SSP5 instead. Code that walks these declarations by position must not assume
        /// ascending SSP order here.
        /// </summary>
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP5ConflictAdj> SeriesForecastGDP2011PCPPPOECDSSP5ConflictAdj { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP5ConflictAdjHi> SeriesForecastGDP2011PCPPPOECDSSP5ConflictAdjHi { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP5ConflictAdjLo> SeriesForecastGDP2011PCPPPOECDSSP5ConflictAdjLo { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP4ConflictAdj> SeriesForecastGDP2011PCPPPOECDSSP4ConflictAdj { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP4ConflictAdjHi> SeriesForecastGDP2011PCPPPOECDSSP4ConflictAdjHi { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP4ConflictAdjLo> SeriesForecastGDP2011PCPPPOECDSSP4ConflictAdjLo { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP3ConflictAdj> SeriesForecastGDP2011PCPPPOECDSSP3ConflictAdj { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP3ConflictAdjHi> SeriesForecastGDP2011PCPPPOECDSSP3ConflictAdjHi { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP3ConflictAdjLo> SeriesForecastGDP2011PCPPPOECDSSP3ConflictAdjLo { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP2ConflictAdj> SeriesForecastGDP2011PCPPPOECDSSP2ConflictAdj { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP2ConflictAdjHi> SeriesForecastGDP2011PCPPPOECDSSP2ConflictAdjHi { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP2ConflictAdjLo> SeriesForecastGDP2011PCPPPOECDSSP2ConflictAdjLo { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdj> SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdj { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdjHi> SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdjHi { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdjLo> SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdjLo { get; set; }
        /// <summary>
        /// The 2017 OECD forecasts carry a Rev23 suffix and run from SSP1 to SSP5, one set each,
        /// with no Hi or Lo variants.
        /// </summary>
        protected virtual DbSet<SeriesForecastGDP2017OECDSSP1Rev23> SeriesForecastGDP2017OECDSSP1Rev23 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2017OECDSSP2Rev23> SeriesForecastGDP2017OECDSSP2Rev23 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2017OECDSSP3Rev23> SeriesForecastGDP2017OECDSSP3Rev23 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2017OECDSSP4Rev23> SeriesForecastGDP2017OECDSSP4Rev23 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2017OECDSSP5Rev23> SeriesForecastGDP2017OECDSSP5Rev23 { get; set; }
        /// <summary>
        /// The 2011 OECD forecasts have the same SSP1 to SSP5 layout as the 2017 block but no Rev23
        /// suffix. The year in the name is the only other difference between the two blocks.
        /// </summary>
        protected virtual DbSet<SeriesForecastGDP2011OECDSSP1> SeriesForecastGDP2011OECDSSP1 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011OECDSSP2> SeriesForecastGDP2011OECDSSP2 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011OECDSSP3> SeriesForecastGDP2011OECDSSP3 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011OECDSSP4> SeriesForecastGDP2011OECDSSP4 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011OECDSSP5> SeriesForecastGDP2011OECDSSP5 { get; set; }
        /// <summary>
        /// The 2017 IIASA forecasts repeat the OECD layout: Rev23 suffix and SSP1 to SSP5, one set
        /// each.
        /// </summary>
        protected virtual DbSet<SeriesForecastGDP2017IIASASSP1Rev23> SeriesForecastGDP2017IIASASSP1Rev23 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2017IIASASSP2Rev23> SeriesForecastGDP2017IIASASSP2Rev23 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2017IIASASSP3Rev23> SeriesForecastGDP2017IIASASSP3Rev23 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2017IIASASSP4Rev23> SeriesForecastGDP2017IIASASSP4Rev23 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2017IIASASSP5Rev23> SeriesForecastGDP2017IIASASSP5Rev23 { get; set; }
        /// <summary>
        /// The 2011 IIASA forecasts, SSP1 to SSP5, carry no Rev23 suffix, matching the 2011 OECD
        /// block.
        /// </summary>
        protected virtual DbSet<SeriesForecastGDP2011IIASASSP1> SeriesForecastGDP2011IIASASSP1 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011IIASASSP2> SeriesForecastGDP2011IIASASSP2 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011IIASASSP3> SeriesForecastGDP2011IIASASSP3 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011IIASASSP4> SeriesForecastGDP2011IIASASSP4 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011IIASASSP5> SeriesForecastGDP2011IIASASSP5 { get; set; }
        /// <summary>
        /// The PCPPP OECD forecasts for 2017 carry Rev23, SSP1 to SSP5. The PCPPP OECD sets below
        /// are distinct from the ConflictAdj sets above, even though those share the 2011 PCPPP
        /// OECD prefix. SeriesForecastGDP2011PCPPPOECDSSP1 and
        /// SeriesForecastGDP2011PCPPPOECDSSP1ConflictAdj are different types and sets.
        /// </summary>
        protected virtual DbSet<SeriesForecastGDP2017PCPPPOECDSSP1Rev23> SeriesForecastGDP2017PCPPPOECDSSP1Rev23 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2017PCPPPOECDSSP2Rev23> SeriesForecastGDP2017PCPPPOECDSSP2Rev23 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2017PCPPPOECDSSP3Rev23> SeriesForecastGDP2017PCPPPOECDSSP3Rev23 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2017PCPPPOECDSSP4Rev23> SeriesForecastGDP2017PCPPPOECDSSP4Rev23 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2017PCPPPOECDSSP5Rev23> SeriesForecastGDP2017PCPPPOECDSSP5Rev23 { get; set; }
        /// <summary>
        /// The 2011 PCPPP OECD forecasts, SSP1 to SSP5, are the unadjusted counterparts of the
        /// ConflictAdj base sets, which use the same prefix plus the ConflictAdj suffix.
        /// </summary>
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP1> SeriesForecastGDP2011PCPPPOECDSSP1 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP2> SeriesForecastGDP2011PCPPPOECDSSP2 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP3> SeriesForecastGDP2011PCPPPOECDSSP3 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP4> SeriesForecastGDP2011PCPPPOECDSSP4 { get; set; }
        protected virtual DbSet<SeriesForecastGDP2011PCPPPOECDSSP5> SeriesForecastGDP2011PCPPPOECDSSP5 { get; set; }
        /// <summary>
        /// The only PCPPP IIASA set in this list is the 2017 Rev23 set for SSP1. Unlike the OECD
        /// PCPPP blocks above, it has no SSP2 to SSP5 sets beside it.
        /// </summary>
        protected virtual DbSet<SeriesForecastGDP2017PCPPPIIASASSP1Rev23> SeriesForecastGDP2017PCPPPIIASASSP1Rev23 { get; set; }


    }

}
