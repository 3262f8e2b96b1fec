/*
 * Declares DbSet properties on the Entity Framework Core context IFsHistSeriesContext, one for
 * each historical series entity type. By name, they cover military, health and education spending;
 * smoking, obesity, diabetes, diarrhoea, malaria and HIV measures; GDP and population; and water,
 * sanitation, electricity, roads, land, ICT and governance. Each set registers its entity type
 * with the context's model and gives a typed way to query or change that series. The sets are
 * protected, so only members of this class or of a derived type can reach them. Nothing here has
 * logic, shared state or a required call order.
 */
using IFs.Data;
using Microsoft.EntityFrameworkCore;

namespace IFs.Data
{
    internal partial class IFsHistSeriesContext : DbContext
    {
        /// <summary>
        /// Every property in this class has the same shape: protected, virtual, with a getter and
        /// setter, and named exactly as its entity type (SeriesGovtMilGDPSIPRI here is a
        /// DbSet&lt;SeriesGovtMilGDPSIPRI&gt;). When a context is created, EF Core finds the DbSet
        /// properties declared on it and assigns them, which is why each one keeps its setter. By
        /// convention the property name also becomes the table name, so renaming a property changes
        /// the table EF Core expects unless the model configuration names the table explicitly.
        /// </summary>
        protected virtual DbSet<SeriesGovtMilGDPSIPRI> SeriesGovtMilGDPSIPRI { get; set; }
        /// <summary>
        /// SeriesGovtMilGDPSIPRI, SeriesGovtMilGDPWDI and the unsuffixed SeriesGovtMilGDP are three
        /// distinct entity types, so each maps to its own table and can be queried on its own;
        /// nothing declared here merges them or chooses between them.
        /// </summary>
        protected virtual DbSet<SeriesGovtMilGDPWDI> SeriesGovtMilGDPWDI { get; set; }
        protected virtual DbSet<SeriesGovtMilGDP> SeriesGovtMilGDP { get; set; }
        /// <summary>
        /// Because these sets are protected, any query on them, for example reading SeriesGovtHlGDP
        /// rows, must be written inside a member of this class or of a derived type, not by a
        /// caller holding the context.
        /// </summary>
        protected virtual DbSet<SeriesGovtHlGDP> SeriesGovtHlGDP { get; set; }
        protected virtual DbSet<SeriesHealthExpTotGDP> SeriesHealthExpTotGDP { get; set; }
        protected virtual DbSet<SeriesHealthExpPrivTot> SeriesHealthExpPrivTot { get; set; }
        /// <summary>
        /// SeriesGovtEdPubGDP, SeriesRDGovtGDP and SeriesRDGDPWDI each get their own type, so
        /// series that may hold the same kind of value still stay in separate tables.
        /// </summary>
        protected virtual DbSet<SeriesGovtEdPubGDP> SeriesGovtEdPubGDP { get; set; }
        protected virtual DbSet<SeriesRDGovtGDP> SeriesRDGovtGDP { get; set; }
        protected virtual DbSet<SeriesRDGDPWDI> SeriesRDGDPWDI { get; set; }
        /// <summary>
        /// These four Calc series come in Cen and Tot pairs for Ed and Health; each pair member is
        /// its own type, so a change made to one has no effect on the other.
        /// </summary>
        protected virtual DbSet<SeriesGovtCalcEdCenGDP> SeriesGovtCalcEdCenGDP { get; set; }
        protected virtual DbSet<SeriesGovtCalcEdTotGDP> SeriesGovtCalcEdTotGDP { get; set; }
        protected virtual DbSet<SeriesGovtCalcHealthCenGDP> SeriesGovtCalcHealthCenGDP { get; set; }
        protected virtual DbSet<SeriesGovtCalcHealthTotGDP> SeriesGovtCalcHealthTotGDP { get; set; }
        /// <summary>
        /// Virtual lets a derived context, or a test double built on this class, override any
        /// single getter, for example to return an in-memory set for the smoking series, without
        /// touching the others.
        /// </summary>
        protected virtual DbSet<SeriesHealthSmokingFemalesSI> SeriesHealthSmokingFemalesSI { get; set; }
        protected virtual DbSet<SeriesHealthSmokingMalesSI> SeriesHealthSmokingMalesSI { get; set; }
        protected virtual DbSet<SeriesHealthSmokingTCS> SeriesHealthSmokingTCS { get; set; }
        /// <summary>
        /// The obesity sets come in Females/Males pairs, and each sex also has a 30Est variant,
        /// giving four separate types; code that needs both sexes must read two sets.
        /// </summary>
        protected virtual DbSet<SeriesHealthObesityFemales> SeriesHealthObesityFemales { get; set; }
        protected virtual DbSet<SeriesHealthObesityFemales30Est> SeriesHealthObesityFemales30Est { get; set; }
        protected virtual DbSet<SeriesHealthObesityMales> SeriesHealthObesityMales { get; set; }
        protected virtual DbSet<SeriesHealthObesityMales30Est> SeriesHealthObesityMales30Est { get; set; }
        /// <summary>
        /// The BMI pair follows the same Females/Males split, and both carry the 30EstMean suffix.
        /// </summary>
        protected virtual DbSet<SeriesHealthBMIFemales30EstMean> SeriesHealthBMIFemales30EstMean { get; set; }
        protected virtual DbSet<SeriesHealthBMIMales30EstMean> SeriesHealthBMIMales30EstMean { get; set; }
        /// <summary>
        /// SeriesHealthIGTPrev and SeriesHealthDiabetesPrev are single sets with no sex or age
        /// split, unlike the banded diabetes sets further down.
        /// </summary>
        protected virtual DbSet<SeriesHealthIGTPrev> SeriesHealthIGTPrev { get; set; }
        protected virtual DbSet<SeriesHealthDiabetesPrev> SeriesHealthDiabetesPrev { get; set; }
        /// <summary>
        /// The smoking-impact series are split into four age bands for each sex: 30to44, 45to59,
        /// 60to69 and 70to100. Males come first, then Females with the same bands, so eight types
        /// in all; adding a band means adding both a new entity type and a matching property.
        /// </summary>
        protected virtual DbSet<SeriesHealthSmokingImpactMales30to44> SeriesHealthSmokingImpactMales30to44 { get; set; }
        protected virtual DbSet<SeriesHealthSmokingImpactMales45to59> SeriesHealthSmokingImpactMales45to59 { get; set; }
        protected virtual DbSet<SeriesHealthSmokingImpactMales60to69> SeriesHealthSmokingImpactMales60to69 { get; set; }
        protected virtual DbSet<SeriesHealthSmokingImpactMales70to100> SeriesHealthSmokingImpactMales70to100 { get; set; }
        /// <summary>
        /// The Females bands match the Males bands above one for one, so code that walks all bands
        /// can pair them by suffix.
        /// </summary>
        protected virtual DbSet<SeriesHealthSmokingImpactFemales30to44> SeriesHealthSmokingImpactFemales30to44 { get; set; }
        protected virtual DbSet<SeriesHealthSmokingImpactFemales45to59> SeriesHealthSmokingImpactFemales45to59 { get; set; }
        protected virtual DbSet<SeriesHealthSmokingImpactFemales60to69> SeriesHealthSmokingImpactFemales60to69 { get; set; }
        protected virtual DbSet<SeriesHealthSmokingImpactFemales70to100> SeriesHealthSmokingImpactFemales70to100 { get; set; }
        /// <summary>
        /// The diabetes RR series use six age bands for each sex: 15to29, 30to44, 45to59, 60to69,
        /// 70to79 and 80to100. That is finer at the top than the smoking-impact bands, which end in
        /// a single 70to100 band, so the two families cannot be matched band for band above 69.
        /// </summary>
        protected virtual DbSet<SeriesHealthDiabetesRRMales15to29> SeriesHealthDiabetesRRMales15to29 { get; set; }
        protected virtual DbSet<SeriesHealthDiabetesRRMales30to44> SeriesHealthDiabetesRRMales30to44 { get; set; }
        protected virtual DbSet<SeriesHealthDiabetesRRMales45to59> SeriesHealthDiabetesRRMales45to59 { get; set; }
        protected virtual DbSet<SeriesHealthDiabetesRRMales60to69> SeriesHealthDiabetesRRMales60to69 { get; set; }
        protected virtual DbSet<SeriesHealthDiabetesRRMales70to79> SeriesHealthDiabetesRRMales70to79 { get; set; }
        protected virtual DbSet<SeriesHealthDiabetesRRMales80to100> SeriesHealthDiabetesRRMales80to100 { get; set; }
        /// <summary>
        /// The Females diabetes RR bands repeat the six Males bands in the same order, for twelve
        /// diabetes RR types in total.
        /// </summary>
        protected virtual DbSet<SeriesHealthDiabetesRRFemales15to29> SeriesHealthDiabetesRRFemales15to29 { get; set; }
        protected virtual DbSet<SeriesHealthDiabetesRRFemales30to44> SeriesHealthDiabetesRRFemales30to44 { get; set; }
        protected virtual DbSet<SeriesHealthDiabetesRRFemales45to59> SeriesHealthDiabetesRRFemales45to59 { get; set; }
        protected virtual DbSet<SeriesHealthDiabetesRRFemales60to69> SeriesHealthDiabetesRRFemales60to69 { get; set; }
        protected virtual DbSet<SeriesHealthDiabetesRRFemales70to79> SeriesHealthDiabetesRRFemales70to79 { get; set; }
        protected virtual DbSet<SeriesHealthDiabetesRRFemales80to100> SeriesHealthDiabetesRRFemales80to100 { get; set; }
        /// <summary>
        /// GDP appears as five separate types: SeriesGDP2011PCPPP and SeriesGDP2017PCPPP, plus
        /// SeriesGDP2005, SeriesGDP2011 and SeriesGDP2017. The year in each name belongs to the
        /// type name, so every year shown is a separate table, not a column.
        /// </summary>
        protected virtual DbSet<SeriesGDP2011PCPPP> SeriesGDP2011PCPPP { get; set; }
        protected virtual DbSet<SeriesGDP2017PCPPP> SeriesGDP2017PCPPP { get; set; }
        protected virtual DbSet<SeriesGDP2005> SeriesGDP2005 { get; set; }
        protected virtual DbSet<SeriesGDP2011> SeriesGDP2011 { get; set; }
        protected virtual DbSet<SeriesGDP2017> SeriesGDP2017 { get; set; }
        /// <summary>
        /// SeriesPopulationUNFilled and SeriesPopulation are distinct types, and neither is derived
        /// from the other here; a caller must pick one explicitly.
        /// </summary>
        protected virtual DbSet<SeriesPopulationUNFilled> SeriesPopulationUNFilled { get; set; }
        protected virtual DbSet<SeriesPopulation> SeriesPopulation { get; set; }
        /// <summary>
        /// The malnutrition sets and SeriesPopulationUnder5Mill sit together but are independent
        /// types; any ratio between them is computed elsewhere, not through these sets.
        /// </summary>
        protected virtual DbSet<SeriesMalnChilWeightSevere> SeriesMalnChilWeightSevere { get; set; }
        protected virtual DbSet<SeriesSevereWasting> SeriesSevereWasting { get; set; }
        protected virtual DbSet<SeriesPopulationUnder5Mill> SeriesPopulationUnder5Mill { get; set; }
        protected virtual DbSet<SeriesMalnChilSAMAdmissionPct> SeriesMalnChilSAMAdmissionPct { get; set; }
        protected virtual DbSet<SeriesMalnChilSAMAdmission> SeriesMalnChilSAMAdmission { get; set; }
        protected virtual DbSet<SeriesMalnChilSAMCuredAdmission> SeriesMalnChilSAMCuredAdmission { get; set; }
        /// <summary>
        /// Smoking for each sex appears in three forms: the plain series, a TobaccoBlend series and
        /// a PrevalenceWHO series. Males come first, then Females in the same order.
        /// </summary>
        protected virtual DbSet<SeriesHealthSmokingMales> SeriesHealthSmokingMales { get; set; }
        protected virtual DbSet<SeriesHealthSmokingTobaccoMalesBlend> SeriesHealthSmokingTobaccoMalesBlend { get; set; }
        protected virtual DbSet<SeriesHealthSmokingPrevalenceWHOMales> SeriesHealthSmokingPrevalenceWHOMales { get; set; }
        protected virtual DbSet<SeriesHealthSmokingFemales> SeriesHealthSmokingFemales { get; set; }
        protected virtual DbSet<SeriesHealthSmokingTobaccoFemalesBlend> SeriesHealthSmokingTobaccoFemalesBlend { get; set; }
        protected virtual DbSet<SeriesHealthSmokingPrevalenceWHOFemales> SeriesHealthSmokingPrevalenceWHOFemales { get; set; }
        /// <summary>
        /// The diarrhoea death series use eight age bands for each sex: 0to4, 5to14, 15to29,
        /// 30to44, 45to59, 60to69, 70to79 and an open-ended 80. Females (F) are listed first here,
        /// the reverse of the Males-first order used above.
        /// </summary>
        protected virtual DbSet<SeriesHealthDiarrhoeaDthsPerYearF0to4> SeriesHealthDiarrhoeaDthsPerYearF0to4 { get; set; }
        protected virtual DbSet<SeriesHealthDiarrhoeaDthsPerYearF5to14> SeriesHealthDiarrhoeaDthsPerYearF5to14 { get; set; }
        protected virtual DbSet<SeriesHealthDiarrhoeaDthsPerYearF15to29> SeriesHealthDiarrhoeaDthsPerYearF15to29 { get; set; }
        protected virtual DbSet<SeriesHealthDiarrhoeaDthsPerYearF30to44> SeriesHealthDiarrhoeaDthsPerYearF30to44 { get; set; }
        protected virtual DbSet<SeriesHealthDiarrhoeaDthsPerYearF45to59> SeriesHealthDiarrhoeaDthsPerYearF45to59 { get; set; }
        protected virtual DbSet<SeriesHealthDiarrhoeaDthsPerYearF60to69> SeriesHealthDiarrhoeaDthsPerYearF60to69 { get; set; }
        protected virtual DbSet<SeriesHealthDiarrhoeaDthsPerYearF70to79> SeriesHealthDiarrhoeaDthsPerYearF70to79 { get; set; }
        protected virtual DbSet<SeriesHealthDiarrhoeaDthsPerYearF80> SeriesHealthDiarrhoeaDthsPerYearF80 { get; set; }
        /// <summary>
        /// The Males (M) bands match the eight Females bands exactly, giving sixteen diarrhoea
        /// types, so code that sums across ages must read eight sets for each sex.
        /// </summary>
        protected virtual DbSet<SeriesHealthDiarrhoeaDthsPerYearM0to4> SeriesHealthDiarrhoeaDthsPerYearM0to4 { get; set; }
        protected virtual DbSet<SeriesHealthDiarrhoeaDthsPerYearM5to14> SeriesHealthDiarrhoeaDthsPerYearM5to14 { get; set; }
        protected virtual DbSet<SeriesHealthDiarrhoeaDthsPerYearM15to29> SeriesHealthDiarrhoeaDthsPerYearM15to29 { get; set; }
        protected virtual DbSet<SeriesHealthDiarrhoeaDthsPerYearM30to44> SeriesHealthDiarrhoeaDthsPerYearM30to44 { get; set; }
        protected virtual DbSet<SeriesHealthDiarrhoeaDthsPerYearM45to59> SeriesHealthDiarrhoeaDthsPerYearM45to59 { get; set; }
        protected virtual DbSet<SeriesHealthDiarrhoeaDthsPerYearM60to69> SeriesHealthDiarrhoeaDthsPerYearM60to69 { get; set; }
        protected virtual DbSet<SeriesHealthDiarrhoeaDthsPerYearM70to79> SeriesHealthDiarrhoeaDthsPerYearM70to79 { get; set; }
        protected virtual DbSet<SeriesHealthDiarrhoeaDthsPerYearM80> SeriesHealthDiarrhoeaDthsPerYearM80 { get; set; }
        /// <summary>
        /// Malaria deaths are held twice, as SeriesHealthMalarDths and as
        /// SeriesHealthMalarDthsper100000; each is its own type.
        /// </summary>
        protected virtual DbSet<SeriesHealthMalarDths> SeriesHealthMalarDths { get; set; }
        protected virtual DbSet<SeriesHealthMalarDthsper100000> SeriesHealthMalarDthsper100000 { get; set; }
        protected virtual DbSet<SeriesMortChildUnder5> SeriesMortChildUnder5 { get; set; }
        /// <summary>
        /// The IHME-prefixed sets come as a triple of Inci, Prev and Dths for Malaria and then for
        /// HIV. SeriesIHMEDthsMalar is a different type from SeriesHealthMalarDths above, so the
        /// two are never the same table by convention.
        /// </summary>
        protected virtual DbSet<SeriesIHMEInciMalariaNumber> SeriesIHMEInciMalariaNumber { get; set; }
        protected virtual DbSet<SeriesIHMEPrevMalariaNumber> SeriesIHMEPrevMalariaNumber { get; set; }
        protected virtual DbSet<SeriesIHMEDthsMalar> SeriesIHMEDthsMalar { get; set; }
        protected virtual DbSet<SeriesIHMEInciHIVNumber> SeriesIHMEInciHIVNumber { get; set; }
        protected virtual DbSet<SeriesIHMEPrevHIVNumber> SeriesIHMEPrevHIVNumber { get; set; }
        protected virtual DbSet<SeriesIHMEDthsHIV> SeriesIHMEDthsHIV { get; set; }
        /// <summary>
        /// These single-series sets for bed nets, ART cover and condom use have no sex or age
        /// split.
        /// </summary>
        protected virtual DbSet<SeriesHealthMalarBedNetsWDI> SeriesHealthMalarBedNetsWDI { get; set; }
        protected virtual DbSet<SeriesHealthUNAIDSARTCoverMidEst> SeriesHealthUNAIDSARTCoverMidEst { get; set; }
        protected virtual DbSet<SeriesHealthHIVMenCondUse> SeriesHealthHIVMenCondUse { get; set; }
        /// <summary>
        /// SeriesUnder5MortRateIHME is a separate type from SeriesMortChildUnder5 declared above,
        /// so both tables can exist side by side.
        /// </summary>
        protected virtual DbSet<SeriesUnder5MortRateIHME> SeriesUnder5MortRateIHME { get; set; }
        protected virtual DbSet<SeriesChildStuntingPercentWDI> SeriesChildStuntingPercentWDI { get; set; }
        /// <summary>
        /// The Exo-prefixed sets keep their upper-case names as they stand; since the property name
        /// drives the default table name, that casing carries into the table name.
        /// </summary>
        protected virtual DbSet<SeriesExoSANITATIONIMPROVED> SeriesExoSANITATIONIMPROVED { get; set; }
        protected virtual DbSet<SeriesExoWATSAFEPIPED> SeriesExoWATSAFEPIPED { get; set; }
        /// <summary>
        /// The IMAGE sets form four groups, LIFETP, TECHTP, REFTP and REF1P5C, each with
        /// electricity, sanitation and water series. In the REFTP group the water type is named
        /// Millions rather than Per, so it does not follow the naming of the other three water
        /// types.
        /// </summary>
        protected virtual DbSet<SeriesElectricityAccessPerIMAGELIFETP> SeriesElectricityAccessPerIMAGELIFETP { get; set; }
        protected virtual DbSet<SeriesSanitationAccessImprovedPerIMAGELIFETP> SeriesSanitationAccessImprovedPerIMAGELIFETP { get; set; }
        protected virtual DbSet<SeriesWaterImprovedAccessPerIMAGELIFETP> SeriesWaterImprovedAccessPerIMAGELIFETP { get; set; }
        protected virtual DbSet<SeriesElectricityAccessPerIMAGETECHTP> SeriesElectricityAccessPerIMAGETECHTP { get; set; }
        protected virtual DbSet<SeriesSanitationAccessImprovedPerIMAGETECHTP> SeriesSanitationAccessImprovedPerIMAGETECHTP { get; set; }
        protected virtual DbSet<SeriesWaterImprovedAccessPerIMAGETECHTP> SeriesWaterImprovedAccessPerIMAGETECHTP { get; set; }
        protected virtual DbSet<SeriesElectricityAccessPerIMAGEREFTP> SeriesElectricityAccessPerIMAGEREFTP { get; set; }
        protected virtual DbSet<SeriesSanitationAccessImprovedPerIMAGEREFTP> SeriesSanitationAccessImprovedPerIMAGEREFTP { get; set; }
        protected virtual DbSet<SeriesWaterImprovedAccessMillionsIMAGEREFTP> SeriesWaterImprovedAccessMillionsIMAGEREFTP { get; set; }
        protected virtual DbSet<SeriesElectricityAccessPerIMAGEREF1P5C> SeriesElectricityAccessPerIMAGEREF1P5C { get; set; }
        protected virtual DbSet<SeriesSanitationAccessImprovedPerIMAGEREF1P5C> SeriesSanitationAccessImprovedPerIMAGEREF1P5C { get; set; }
        protected virtual DbSet<SeriesWaterImprovedAccessPerIMAGEREF1P5C> SeriesWaterImprovedAccessPerIMAGEREF1P5C { get; set; }
        /// <summary>
        /// The WHO2012 water sets come in Filtered/NoFilter pairs for UnImp, OthImp and Piped, six
        /// types in all.
        /// </summary>
        protected virtual DbSet<SeriesWHO2012WaterUnImpFiltered> SeriesWHO2012WaterUnImpFiltered { get; set; }
        protected virtual DbSet<SeriesWHO2012WaterUnImpNoFilter> SeriesWHO2012WaterUnImpNoFilter { get; set; }
        protected virtual DbSet<SeriesWHO2012WaterOthImpFiltered> SeriesWHO2012WaterOthImpFiltered { get; set; }
        protected virtual DbSet<SeriesWHO2012WaterOthImpNoFilter> SeriesWHO2012WaterOthImpNoFilter { get; set; }
        protected virtual DbSet<SeriesWHO2012WaterPipedFiltered> SeriesWHO2012WaterPipedFiltered { get; set; }
        protected virtual DbSet<SeriesWHO2012WaterPipedNoFilter> SeriesWHO2012WaterPipedNoFilter { get; set; }
        /// <summary>
        /// The electricity sets split access into Urban, Rural and National as three types, next to
        /// capacity, losses, production, share of demand and consumption per head.
        /// </summary>
        protected virtual DbSet<SeriesEnElecTotalCapacityEIA> SeriesEnElecTotalCapacityEIA { get; set; }
        protected virtual DbSet<SeriesEnElecAccessUrban> SeriesEnElecAccessUrban { get; set; }
        protected virtual DbSet<SeriesEnElecAccessRural> SeriesEnElecAccessRural { get; set; }
        protected virtual DbSet<SeriesEnElecAccessNational> SeriesEnElecAccessNational { get; set; }
        protected virtual DbSet<SeriesEnElecTransLoss> SeriesEnElecTransLoss { get; set; }
        protected virtual DbSet<SeriesEnProdElec> SeriesEnProdElec { get; set; }
        protected virtual DbSet<SeriesEnElecShrEnDem> SeriesEnElecShrEnDem { get; set; }
        protected virtual DbSet<SeriesEnElecConsPerCap> SeriesEnElecConsPerCap { get; set; }
        /// <summary>
        /// SeriesRoadsPaved and SeriesRoadPavedKm differ in both spelling and suffix and are
        /// separate types; keep the exact names when querying, since each property name matches its
        /// own type.
        /// </summary>
        protected virtual DbSet<SeriesRoadsTotalNetwork> SeriesRoadsTotalNetwork { get; set; }
        protected virtual DbSet<SeriesRoadsPaved> SeriesRoadsPaved { get; set; }
        protected virtual DbSet<SeriesRoadPavedKm> SeriesRoadPavedKm { get; set; }
        /// <summary>
        /// The WSSJMP Total sanitation sets cover Improved, Shared, OpenDefecation and
        /// OtherUnimproved. The Total water sets here cover Piped, OtherImproved, OtherUnImproved
        /// and Surface; more Total water levels follow further down.
        /// </summary>
        protected virtual DbSet<SeriesWSSJMPSanitationTotalImproved> SeriesWSSJMPSanitationTotalImproved { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationTotalShared> SeriesWSSJMPSanitationTotalShared { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationTotalOpenDefecation> SeriesWSSJMPSanitationTotalOpenDefecation { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationTotalOtherUnimproved> SeriesWSSJMPSanitationTotalOtherUnimproved { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterTotalPiped> SeriesWSSJMPWaterTotalPiped { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterTotalOtherImproved> SeriesWSSJMPWaterTotalOtherImproved { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterTotalOtherUnImproved> SeriesWSSJMPWaterTotalOtherUnImproved { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterTotalSurface> SeriesWSSJMPWaterTotalSurface { get; set; }
        /// <summary>
        /// The two waste water connection series, Col and Treat, are independent types.
        /// </summary>
        protected virtual DbSet<SeriesWasteWaterColConnect> SeriesWasteWaterColConnect { get; set; }
        protected virtual DbSet<SeriesWasteWaterTreatConnect> SeriesWasteWaterTreatConnect { get; set; }
        /// <summary>
        /// The ICT sets are split into two runs, with the land sets between them; the order of
        /// declaration here has no effect on the model EF Core builds.
        /// </summary>
        protected virtual DbSet<SeriesICTTelephoneLinesPer100> SeriesICTTelephoneLinesPer100 { get; set; }
        protected virtual DbSet<SeriesICTComputerHousehold> SeriesICTComputerHousehold { get; set; }
        protected virtual DbSet<SeriesICTInternetHousehold> SeriesICTInternetHousehold { get; set; }
        protected virtual DbSet<SeriesRoadRuralAccessIndex> SeriesRoadRuralAccessIndex { get; set; }
        /// <summary>
        /// The four land sets cover agricultural area and irrigation potential, potential reached
        /// and equipped area.
        /// </summary>
        protected virtual DbSet<SeriesLandAgri> SeriesLandAgri { get; set; }
        protected virtual DbSet<SeriesLandIrPotential> SeriesLandIrPotential { get; set; }
        protected virtual DbSet<SeriesLandIrPotentialReached> SeriesLandIrPotentialReached { get; set; }
        protected virtual DbSet<SeriesLandIrAreaEquip> SeriesLandIrAreaEquip { get; set; }
        /// <summary>
        /// This second ICT run covers cell and broadband subscriptions, a development index and
        /// expenditure as a share of GDP.
        /// </summary>
        protected virtual DbSet<SeriesICTTelephoneCellSubscribersPer100> SeriesICTTelephoneCellSubscribersPer100 { get; set; }
        protected virtual DbSet<SeriesICTBroadbandSubscribersPer100ITU> SeriesICTBroadbandSubscribersPer100ITU { get; set; }
        protected virtual DbSet<SeriesICTBroadbandMobileSubsPer100> SeriesICTBroadbandMobileSubsPer100 { get; set; }
        protected virtual DbSet<SeriesICTCYBICTDevelopmentIndexITU> SeriesICTCYBICTDevelopmentIndexITU { get; set; }
        protected virtual DbSet<SeriesICTExpendGDP> SeriesICTExpendGDP { get; set; }
        /// <summary>
        /// SeriesGovernanceEffect and SeriesGovernanceRegQual are two separate types.
        /// </summary>
        protected virtual DbSet<SeriesGovernanceEffect> SeriesGovernanceEffect { get; set; }
        protected virtual DbSet<SeriesGovernanceRegQual> SeriesGovernanceRegQual { get; set; }
        /// <summary>
        /// SeriesEnConTotalWDI and SeriesHouseholds are standalone sets that stand apart from the
        /// groups around them.
        /// </summary>
        protected virtual DbSet<SeriesEnConTotalWDI> SeriesEnConTotalWDI { get; set; }
        protected virtual DbSet<SeriesHouseholds> SeriesHouseholds { get; set; }
        /// <summary>
        /// The Rural water sets run Surface, Unimproved, Limited, Basic and SafelyManaged; the
        /// Urban sets below repeat the same five levels.
        /// </summary>
        protected virtual DbSet<SeriesWSSJMPWaterRuralSurface> SeriesWSSJMPWaterRuralSurface { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterRuralUnimproved> SeriesWSSJMPWaterRuralUnimproved { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterRuralLimited> SeriesWSSJMPWaterRuralLimited { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterRuralBasic> SeriesWSSJMPWaterRuralBasic { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterRuralSafelyManaged> SeriesWSSJMPWaterRuralSafelyManaged { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterUrbanSurface> SeriesWSSJMPWaterUrbanSurface { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterUrbanUnimproved> SeriesWSSJMPWaterUrbanUnimproved { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterUrbanLimited> SeriesWSSJMPWaterUrbanLimited { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterUrbanBasic> SeriesWSSJMPWaterUrbanBasic { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterUrbanSafelyManaged> SeriesWSSJMPWaterUrbanSafelyManaged { get; set; }
        /// <summary>
        /// The Total water sets here add Unimproved, Limited, Basic and SafelyManaged.
        /// SeriesWSSJMPWaterTotalSurface is declared earlier with the other Total sets, so all five
        /// levels exist for Total too, and SeriesWSSJMPWaterTotalUnimproved is a different type
        /// from SeriesWSSJMPWaterTotalOtherUnImproved.
        /// </summary>
        protected virtual DbSet<SeriesWSSJMPWaterTotalUnimproved> SeriesWSSJMPWaterTotalUnimproved { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterTotalLimited> SeriesWSSJMPWaterTotalLimited { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterTotalBasic> SeriesWSSJMPWaterTotalBasic { get; set; }
        protected virtual DbSet<SeriesWSSJMPWaterTotalSafelyManaged> SeriesWSSJMPWaterTotalSafelyManaged { get; set; }
        /// <summary>
        /// Only two Rural sanitation sets are declared, OpenDefecation and Unimproved, so rural
        /// sanitation has no Improved or Shared set to match the Total sanitation sets.
        /// </summary>
        protected virtual DbSet<SeriesWSSJMPSanitationRuralOpenDefecation> SeriesWSSJMPSanitationRuralOpenDefecation { get; set; }
        protected virtual DbSet<SeriesWSSJMPSanitationRuralUnimproved> SeriesWSSJMPSanitationRuralUnimproved { get; set; }
    }
}
