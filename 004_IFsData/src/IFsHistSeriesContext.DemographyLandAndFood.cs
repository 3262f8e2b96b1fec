/*
 * Declares one part of the partial IFsHistSeriesContext: the entity sets for historical series on
 * labour, births and deaths, HIV, urbanisation, migration, land use, crops, meat, fish and
 * nutrition. Each set is a protected virtual DbSet of its own Series entity type, and the file
 * contains no logic. EF Core reads these properties from the DbContext to learn which entity types
 * belong to the model. When no other mapping is set, a property's name also serves as its default
 * table name. Because the sets are protected, only this class and its subclasses can query them
 * directly.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Metadata.Builders;

namespace IFs.Data
{
    internal partial class IFsHistSeriesContext : DbContext
    {

        #region database set list

        /// <summary>
        /// Under EF Core's default convention, a DbSet property's name is used as the table name
        /// unless another part of the model sets one explicitly. Renaming any property below can
        /// therefore change the table it maps to. The female and male labour series are separate
        /// entity types, so each has its own set and is queried separately.
        /// </summary>
        protected virtual DbSet<SeriesLabAgrPcntTotFem> LabAgrPcntTotFem { get; set; }

        protected virtual DbSet<SeriesLabAgrPcntTotMale> LabAgrPcntTotMale { get; set; }

        /// <summary>
        /// Births and deaths are two distinct entity types, each with a short property name that is
        /// kept exactly as written, since it doubles as the default table name.
        /// </summary>
        protected virtual DbSet<SeriesCBR> CBR { get; set; }

        protected virtual DbSet<SeriesCDR> CDR { get; set; }

        /// <summary>
        /// The central HIV rate and its High and Low variants are three separate entity types. Each
        /// variant is read through its own set, not through a filter on one shared set.
        /// </summary>
        protected virtual DbSet<SeriesHIVRATE> HIVRATE { get; set; }

        protected virtual DbSet<SeriesHIVRATEHigh> HIVRATEHigh { get; set; }

        protected virtual DbSet<SeriesHIVRATELow> HIVRATELow { get; set; }

        /// <summary>
        /// This property and the next are both typed SeriesHIVPeaks. EF Core builds one entity type
        /// per CLR type, so the two properties are two handles on the same entity set, not two
        /// separate tables.
        /// </summary>
        protected virtual DbSet<SeriesHIVPeaks> hivpeakyr { get; set; }

        protected virtual DbSet<SeriesHIVPeaks> hivpeakr { get; set; }

        /// <summary>
        /// The property name differs from its entity type SeriesIHMEDthsHIV. The type decides which
        /// entity and columns are used. The property name only decides how the set is referenced
        /// and, by convention, its default table name.
        /// </summary>
        protected virtual DbSet<SeriesIHMEDthsHIV> AIDSDTHS { get; set; }
        
        /// <summary>
        /// The High and Low AIDS death series are separate types, parallel to the three HIV rate
        /// sets above.
        /// </summary>
        protected virtual DbSet<SeriesAIDSDthsHigh> AIDSDthsHigh { get; set; }

        protected virtual DbSet<SeriesAIDSDthsLow> AIDSDthsLow { get; set; }

        /// <summary>
        /// Urban population and the age ratio are independent single sets with no High or Low
        /// variants.
        /// </summary>
        protected virtual DbSet<SeriesPOPURBAN> POPURBAN { get; set; }

        protected virtual DbSet<SeriesAgeRatio> AgeRatio { get; set; }

        /// <summary>
        /// The four migration sets pair a rate with a count, once from UNPD alone and once from the
        /// merged UNPD and Abel source. All four entity types stay distinct.
        /// </summary>
        protected virtual DbSet<SeriesForecastNetMigrationRateUNPD> SeriesForecastNetMigrationRateUNPD { get; set; }

        protected virtual DbSet<SeriesForecastNetMigrationUNPD> SeriesForecastNetMigrationUNPD { get; set; }

        protected virtual DbSet<SeriesForecastNetMigrationRateMergedUNPDAbel> SeriesForecastNetMigrationRateMergedUNPDAbel
        { get; set; }

        protected virtual DbSet<SeriesForecastNetMigrationMergedUNPDAbel> SeriesForecastNetMigrationMergedUNPDAbel
        { get; set; }

        /// <summary>
        /// The property name NEONATMOR is shorter than its type SeriesHealthMortNeoNatRate, and the
        /// property name is the one that drives the default table mapping.
        /// </summary>
        protected virtual DbSet<SeriesHealthMortNeoNatRate> NEONATMOR { get; set; }

        /// <summary>
        /// SeriesExoLDCROP and SeriesExoYL use the type name as the property name, so their default
        /// table names match their class names.
        /// </summary>
        protected virtual DbSet<SeriesExoLDCROP> SeriesExoLDCROP { get; set; }

        protected virtual DbSet<SeriesExoYL> SeriesExoYL { get; set; }

        /// <summary>
        /// The IMAGE series come in four groups, with the suffixes LIFETP, TECHTP, REFTP and
        /// REF1P5C. Each group has four sets: agricultural production, cropland, cereal yield per
        /// hectare and food demand in calories. Adding a scenario means adding all four types and
        /// sets with the same pattern.
        /// </summary>
        protected virtual DbSet<SeriesAgriculturalProductionIMAGELIFETP> SeriesAgriculturalProductionIMAGELIFETP
        { get; set; }

        protected virtual DbSet<SeriesLandcoverCroplandIMAGELIFETP> SeriesLandcoverCroplandIMAGELIFETP
        { get; set; }

        protected virtual DbSet<SeriesYieldcerealCropYieldperHectareIMAGELIFETP> SeriesYieldcerealCropYieldperHectareIMAGELIFETP 
        { get; set; }

        protected virtual DbSet<SeriesFooddemandCaloriesIMAGELIFETP> SeriesFooddemandCaloriesIMAGELIFETP
        { get; set; }

        /// <summary>
        /// This is the TECHTP group, with the same four kinds of set as LIFETP above.
        /// </summary>
        protected virtual DbSet<SeriesAgriculturalProductionIMAGETECHTP> SeriesAgriculturalProductionIMAGETECHTP
        { get; set; }

        protected virtual DbSet<SeriesLandcoverCroplandIMAGETECHTP> SeriesLandcoverCroplandIMAGETECHTP
        { get; set; }

        protected virtual DbSet<SeriesYieldcerealCropYieldperHectareIMAGETECHTP> SeriesYieldcerealCropYieldperHectareIMAGETECHTP
        { get; set; }

        protected virtual DbSet<SeriesFooddemandCaloriesIMAGETECHTP> SeriesFooddemandCaloriesIMAGETECHTP
        { get; set; }

        /// <summary>
        /// This is the REFTP group, again with production, cropland, yield and calorie demand.
        /// </summary>
        protected virtual DbSet<SeriesAgriculturalProductionIMAGEREFTP> SeriesAgriculturalProductionIMAGEREFTP
        { get; set; }

        protected virtual DbSet<SeriesLandcoverCroplandIMAGEREFTP> SeriesLandcoverCroplandIMAGEREFTP
        { get; set; }

        protected virtual DbSet<SeriesYieldcerealCropYieldperHectareIMAGEREFTP> SeriesYieldcerealCropYieldperHectareIMAGEREFTP
        { get; set; }

        protected virtual DbSet<SeriesFooddemandCaloriesIMAGEREFTP> SeriesFooddemandCaloriesIMAGEREFTP
        { get; set; }

        /// <summary>
        /// This is the REF1P5C group, the last of the four IMAGE groups.
        /// </summary>
        protected virtual DbSet<SeriesAgriculturalProductionIMAGEREF1P5C> SeriesAgriculturalProductionIMAGEREF1P5C
        { get; set; }

        protected virtual DbSet<SeriesLandcoverCroplandIMAGEREF1P5C> SeriesLandcoverCroplandIMAGEREF1P5C
        { get; set; }

        protected virtual DbSet<SeriesYieldcerealCropYieldperHectareIMAGEREF1P5C> SeriesYieldcerealCropYieldperHectareIMAGEREF1P5C
        { get; set; }

        protected virtual DbSet<SeriesFooddemandCaloriesIMAGEREF1P5C> SeriesFooddemandCaloriesIMAGEREF1P5C
        { get; set; }

        /// <summary>
        /// These malnutrition inputs cover dietary energy supply, caloric distribution and minimum
        /// nutrient requirement. Each is its own entity type.
        /// </summary>
        protected virtual DbSet<SeriesMalnDietEnSup> SeriesMalnDietEnSup
        { get; set; }

        /// <summary>
        /// The High Eitelberg potential arable land set is declared here. Its Med and Low
        /// counterparts are declared further down, alongside SeriesLandPotentialArable.
        /// </summary>
        protected virtual DbSet<SeriesPotArableLandEitelbergHigh> SeriesPotArableLandEitelbergHigh
        { get; set; }

        /// <summary>
        /// This is a single yield series with no High or Low variants.
        /// </summary>
        protected virtual DbSet<SeriesYieldIntWtMueller> SeriesYieldIntWtMueller
        { get; set; }

        protected virtual DbSet<SeriesMalnCaloricDistribution> SeriesMalnCaloricDistribution
        { get; set; }

        protected virtual DbSet<SeriesMalnMinNutrRequired> SeriesMalnMinNutrRequired
        { get; set; }

        /// <summary>
        /// The total land area and its Crop, Grazing, Forest and Other parts are held in five
        /// separate sets. LD_ prefixed property names set their default table names.
        /// </summary>
        protected virtual DbSet<SeriesLandTotal> LandTotal
        { get; set; }

        protected virtual DbSet<SeriesLandCrop> LD_Crop
        { get; set; }

        protected virtual DbSet<SeriesLandGrazing> LD_Grazing
        { get; set; }

        protected virtual DbSet<SeriesLandForest> LD_Forest
        { get; set; }

        protected virtual DbSet<SeriesLandOther> LD_Other
        { get; set; }

        /// <summary>
        /// Several built-up land series sit side by side. LD_Urban is typed
        /// SeriesLandBuiltGFNCorine, while the GAEZ, glc and Sage variants keep property names
        /// equal to their types.
        /// </summary>
        protected virtual DbSet<SeriesLandUrbanBuilt> SeriesLandUrbanBuilt
        { get; set; }

        protected virtual DbSet<SeriesLandBuiltGFNCorine> LD_Urban
        { get; set; }

        protected virtual DbSet<SeriesLandBuiltGFNGAEZ> SeriesLandBuiltGFNGAEZ
        { get; set; }

        protected virtual DbSet<SeriesLandBuiltGFNglc> SeriesLandBuiltGFNglc 
        { get; set; }

        protected virtual DbSet<SeriesLandBuiltGFNSage> SeriesLandBuiltGFNSage 
        { get; set; }

        /// <summary>
        /// Potential arable land appears here, together with the Med and Low Eitelberg sets, which
        /// complement the High set declared above.
        /// </summary>
        protected virtual DbSet<SeriesLandPotentialArable> SeriesLandPotentialArable
        { get; set; }

        protected virtual DbSet<SeriesPotArableLandEitelbergMed> SeriesPotArableLandEitelbergMed
        { get; set; }

        protected virtual DbSet<SeriesPotArableLandEitelbergLow> SeriesPotArableLandEitelbergLow
        { get; set; }

        /// <summary>
        /// The fish calorie sets cover eleven categories: Cephalopods, Crustaceans, Demersal,
        /// Freshwater, Marine, Molluscs, Pelagic, AqAnimals, AqPlants, BodyOil and LiverOil. The
        /// protein and food supply blocks below repeat the same eleven categories in the same
        /// order.
        /// </summary>
        protected virtual DbSet<SeriesAgFishCalPerCapPerDayCephalopodsFAO> SeriesAgFishCalPerCapPerDayCephalopodsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishCalPerCapPerDayCrustaceansFAO> SeriesAgFishCalPerCapPerDayCrustaceansFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishCalPerCapPerDayDemersalFAO> SeriesAgFishCalPerCapPerDayDemersalFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishCalPerCapPerDayFreshwaterFAO> SeriesAgFishCalPerCapPerDayFreshwaterFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishCalPerCapPerDayMarineFAO> SeriesAgFishCalPerCapPerDayMarineFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishCalPerCapPerDayMolluscsFAO> SeriesAgFishCalPerCapPerDayMolluscsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishCalPerCapPerDayPelagicFAO> SeriesAgFishCalPerCapPerDayPelagicFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishCalPerCapPerDayAqAnimalsFAO> SeriesAgFishCalPerCapPerDayAqAnimalsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishCalPerCapPerDayAqPlantsFAO> SeriesAgFishCalPerCapPerDayAqPlantsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishCalPerCapPerDayBodyOilFAO> SeriesAgFishCalPerCapPerDayBodyOilFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishCalPerCapPerDayLiverOilFAO> SeriesAgFishCalPerCapPerDayLiverOilFAO
        { get; set; }

        /// <summary>
        /// The fish protein per capita per day sets cover the same eleven categories as the calorie
        /// sets, one entity type each.
        /// </summary>
        protected virtual DbSet<SeriesAgFishProteinPerCapPerDayCephalopodsFAO> SeriesAgFishProteinPerCapPerDayCephalopodsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishProteinPerCapPerDayCrustaceansFAO> SeriesAgFishProteinPerCapPerDayCrustaceansFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishProteinPerCapPerDayDemersalFAO> SeriesAgFishProteinPerCapPerDayDemersalFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishProteinPerCapPerDayFreshwaterFAO> SeriesAgFishProteinPerCapPerDayFreshwaterFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishProteinPerCapPerDayMarineFAO> SeriesAgFishProteinPerCapPerDayMarineFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishProteinPerCapPerDayMolluscsFAO> SeriesAgFishProteinPerCapPerDayMolluscsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishProteinPerCapPerDayPelagicFAO> SeriesAgFishProteinPerCapPerDayPelagicFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishProteinPerCapPerDayAqAnimalsFAO> SeriesAgFishProteinPerCapPerDayAqAnimalsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishProteinPerCapPerDayAqPlantsFAO> SeriesAgFishProteinPerCapPerDayAqPlantsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishProteinPerCapPerDayBodyOilFAO> SeriesAgFishProteinPerCapPerDayBodyOilFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishProteinPerCapPerDayLiverOilFAO> SeriesAgFishProteinPerCapPerDayLiverOilFAO
        { get; set; }

        /// <summary>
        /// The fish food supply per capita per day sets cover the same eleven categories once more.
        /// </summary>
        protected virtual DbSet<SeriesAgFishFoodSupplyPerCapPerDayCephalopodsFAO> SeriesAgFishFoodSupplyPerCapPerDayCephalopodsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishFoodSupplyPerCapPerDayCrustaceansFAO> SeriesAgFishFoodSupplyPerCapPerDayCrustaceansFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishFoodSupplyPerCapPerDayDemersalFAO> SeriesAgFishFoodSupplyPerCapPerDayDemersalFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishFoodSupplyPerCapPerDayFreshwaterFAO> SeriesAgFishFoodSupplyPerCapPerDayFreshwaterFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishFoodSupplyPerCapPerDayMarineFAO> SeriesAgFishFoodSupplyPerCapPerDayMarineFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishFoodSupplyPerCapPerDayMolluscsFAO> SeriesAgFishFoodSupplyPerCapPerDayMolluscsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishFoodSupplyPerCapPerDayPelagicFAO> SeriesAgFishFoodSupplyPerCapPerDayPelagicFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishFoodSupplyPerCapPerDayAqAnimalsFAO> SeriesAgFishFoodSupplyPerCapPerDayAqAnimalsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishFoodSupplyPerCapPerDayAqPlantsFAO> SeriesAgFishFoodSupplyPerCapPerDayAqPlantsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishFoodSupplyPerCapPerDayBodyOilFAO> SeriesAgFishFoodSupplyPerCapPerDayBodyOilFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishFoodSupplyPerCapPerDayLiverOilFAO> SeriesAgFishFoodSupplyPerCapPerDayLiverOilFAO
        { get; set; }

        /// <summary>
        /// Calories per capita per day for crops and for meat are two separate sets, parallel to
        /// the fish calorie sets.
        /// </summary>
        protected virtual DbSet<SeriesAGCropCalPerCapPerDayFAO> SeriesAGCropCalPerCapPerDayFAO
        { get; set; }

        protected virtual DbSet<SeriesAGMeatCalPerCapPerDayFAO> SeriesAGMeatCalPerCapPerDayFAO
        { get; set; }

        /// <summary>
        /// The property names MALNCHP and MALNPOPP differ from their types, SeriesMalnChilWeightWB
        /// and SeriesMalnPop. The UN and WB population variants that follow keep their type names
        /// as property names.
        /// </summary>
        protected virtual DbSet<SeriesMalnChilWeightWB> MALNCHP 
        { get; set; }

        protected virtual DbSet<SeriesMalnPop> MALNPOPP
        { get; set; }

        protected virtual DbSet<SeriesMalnPopUN> SeriesMalnPopUN
        { get; set; }

        protected virtual DbSet<SeriesMalnPopWB> SeriesMalnPopWB
        { get; set; }

        /// <summary>
        /// The crop and meat protein sets use PROTEINPC_ prefixed property names rather than their
        /// type names.
        /// </summary>
        protected virtual DbSet<SeriesAGCropProteinPerCapPerDayFAO> PROTEINPC_Crop 
        { get; set; }

        protected virtual DbSet<SeriesAGMeatProteinPerCapPerDayFAO> PROTEINPC_Meat 
        { get; set; }

        /// <summary>
        /// Food supply per capita per day for crops and for meat, parallel to the fish food supply
        /// block.
        /// </summary>
        protected virtual DbSet<SeriesAGCropFoodSupplyPerCapPerDayFAO> SeriesAGCropFoodSupplyPerCapPerDayFAO
        { get; set; }

        protected virtual DbSet<SeriesAGMeatFoodSupplyPerCapPerDayFAO> SeriesAGMeatFoodSupplyPerCapPerDayFAO
        { get; set; }

        /// <summary>
        /// The fish-to-food sets use the same eleven categories as the calorie block.
        /// </summary>
        protected virtual DbSet<SeriesAgFishtoFoodCephalopodsFAO> SeriesAgFishtoFoodCephalopodsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFoodCrustaceansFAO> SeriesAgFishtoFoodCrustaceansFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFoodDemersalFAO> SeriesAgFishtoFoodDemersalFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFoodFreshwaterFAO> SeriesAgFishtoFoodFreshwaterFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFoodMarineFAO> SeriesAgFishtoFoodMarineFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFoodMolluscsFAO> SeriesAgFishtoFoodMolluscsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFoodPelagicFAO> SeriesAgFishtoFoodPelagicFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFoodAqAnimalsFAO> SeriesAgFishtoFoodAqAnimalsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFoodAqPlantsFAO> SeriesAgFishtoFoodAqPlantsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFoodBodyOilFAO> SeriesAgFishtoFoodBodyOilFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFoodLiverOilFAO> SeriesAgFishtoFoodLiverOilFAO
        { get; set; }

        /// <summary>
        /// The fish-to-feed sets also have eleven entries, but the list differs from the food
        /// block: AqAnimals is absent and Meal is added. A category therefore cannot be assumed to
        /// exist for every use.
        /// </summary>
        protected virtual DbSet<SeriesAgFishtoFeedCephalopodsFAO> SeriesAgFishtoFeedCephalopodsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFeedCrustaceansFAO> SeriesAgFishtoFeedCrustaceansFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFeedDemersalFAO> SeriesAgFishtoFeedDemersalFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFeedFreshwaterFAO> SeriesAgFishtoFeedFreshwaterFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFeedMarineFAO> SeriesAgFishtoFeedMarineFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFeedMolluscsFAO> SeriesAgFishtoFeedMolluscsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFeedPelagicFAO> SeriesAgFishtoFeedPelagicFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFeedAqPlantsFAO> SeriesAgFishtoFeedAqPlantsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFeedBodyOilFAO> SeriesAgFishtoFeedBodyOilFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFeedLiverOilFAO> SeriesAgFishtoFeedLiverOilFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoFeedMealFAO> SeriesAgFishtoFeedMealFAO
        { get; set; }

        /// <summary>
        /// The fish-to-seed sets have eight entries, Cephalopods through AqAnimals, with no
        /// AqPlants, BodyOil, LiverOil or Meal.
        /// </summary>
        protected virtual DbSet<SeriesAgFishtoSeedCephalopodsFAO> SeriesAgFishtoSeedCephalopodsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoSeedCrustaceansFAO> SeriesAgFishtoSeedCrustaceansFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoSeedDemersalFAO> SeriesAgFishtoSeedDemersalFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoSeedFreshwaterFAO> SeriesAgFishtoSeedFreshwaterFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoSeedMarineFAO> SeriesAgFishtoSeedMarineFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoSeedMolluscsFAO> SeriesAgFishtoSeedMolluscsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoSeedPelagicFAO> SeriesAgFishtoSeedPelagicFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoSeedAqAnimalsFAO> SeriesAgFishtoSeedAqAnimalsFAO
        { get; set; }

        /// <summary>
        /// The fish other-utilisation sets have twelve entries: all eleven food categories plus
        /// Meal.
        /// </summary>
        protected virtual DbSet<SeriesAgFishtoOtherUtilCephalopodsFAO> SeriesAgFishtoOtherUtilCephalopodsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoOtherUtilCrustaceansFAO> SeriesAgFishtoOtherUtilCrustaceansFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoOtherUtilDemersalFAO> SeriesAgFishtoOtherUtilDemersalFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoOtherUtilFreshwaterFAO> SeriesAgFishtoOtherUtilFreshwaterFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoOtherUtilMarineFAO> SeriesAgFishtoOtherUtilMarineFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoOtherUtilMolluscsFAO> SeriesAgFishtoOtherUtilMolluscsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoOtherUtilPelagicFAO> SeriesAgFishtoOtherUtilPelagicFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoOtherUtilAqAnimalsFAO> SeriesAgFishtoOtherUtilAqAnimalsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoOtherUtilAqPlantsFAO> SeriesAgFishtoOtherUtilAqPlantsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoOtherUtilBodyOilFAO> SeriesAgFishtoOtherUtilBodyOilFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoOtherUtilLiverOilFAO> SeriesAgFishtoOtherUtilLiverOilFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishtoOtherUtilMealFAO> SeriesAgFishtoOtherUtilMealFAO
        { get; set; }

        /// <summary>
        /// Crop and meat utilisation sets come in pairs for six uses: food, food manufacture, seed,
        /// other utilisation, feed and waste. Each pair is one crop type and one meat type.
        /// </summary>
        protected virtual DbSet<SeriesAGCroptoFoodFAO> SeriesAGCroptoFoodFAO
        { get; set; }

        protected virtual DbSet<SeriesAGMeattoFoodFAO> SeriesAGMeattoFoodFAO
        { get; set; }

        protected virtual DbSet<SeriesAGCroptoFoodManuFAO> SeriesAGCroptoFoodManuFAO
        { get; set; }

        protected virtual DbSet<SeriesAGMeattoFoodManuFAO> SeriesAGMeattoFoodManuFAO
        { get; set; }

        protected virtual DbSet<SeriesAGCroptoSeedFAO> SeriesAGCroptoSeedFAO
        { get; set; }

        protected virtual DbSet<SeriesAGMeattoSeedFAO> SeriesAGMeattoSeedFAO
        { get; set; }

        protected virtual DbSet<SeriesAGCroptoOtherUtilFAO> SeriesAGCroptoOtherUtilFAO
        { get; set; }

        protected virtual DbSet<SeriesAGMeattoOtherUtilFAO> SeriesAGMeattoOtherUtilFAO
        { get; set; }

        protected virtual DbSet<SeriesAGCroptoFeedFAO> SeriesAGCroptoFeedFAO
        { get; set; }

        protected virtual DbSet<SeriesAGMeattoFeedFAO> SeriesAGMeattoFeedFAO
        { get; set; }

        protected virtual DbSet<SeriesAGCroptoWasteFAO> SeriesAGCroptoWasteFAO
        { get; set; }

        protected virtual DbSet<SeriesAGMeattoWasteFAO> SeriesAGMeattoWasteFAO
        { get; set; }

        /// <summary>
        /// Fish production has eight sets, with the same categories as the seed block, Cephalopods
        /// through AqAnimals.
        /// </summary>
        protected virtual DbSet<SeriesAgFishProdCephalopodsFAO> SeriesAgFishProdCephalopodsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishProdCrustaceansFAO> SeriesAgFishProdCrustaceansFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishProdDemersalFAO> SeriesAgFishProdDemersalFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishProdFreshwaterFAO> SeriesAgFishProdFreshwaterFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishProdMarineFAO> SeriesAgFishProdMarineFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishProdMolluscsFAO> SeriesAgFishProdMolluscsFAO
        { get; set; }

        protected virtual DbSet<SeriesAgFishProdPelagicFAO> SeriesAgFishProdPelagicFAO
        { get; set; }

        /// <summary>
        /// A new series needs its own entity type plus a property here. Adding a second property of
        /// an existing type, as with SeriesHIVPeaks, creates no second table.
        /// </summary>
        protected virtual DbSet<SeriesAgFishProdAqAnimalsFAO> SeriesAgFishProdAqAnimalsFAO
        { get; set; }

        #endregion

    }
}
