#pragma warning disable CS1591

namespace IFs.Data;

internal partial class IFsHistSeriesContext : Microsoft.EntityFrameworkCore.DbContext
{
    /// <summary>
    /// The MYS forecast sets come in sex variants (Female, Male, BothSexes) for two age floors,
    /// Above15YRs and Above25YRs. All of them end in IIASASSP1. Property names match their entity
    /// type names exactly, so a lookup by either name finds the same set.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastMYSFemaleAbove15YRsIIASASSP1> SeriesForecastMYSFemaleAbove15YRsIIASASSP1 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastMYSBothSexesAbove15YRsIIASASSP1> SeriesForecastMYSBothSexesAbove15YRsIIASASSP1 { get; set; }

    /// <summary>
    /// Three EdYearsAge25 sets split by sex: Male, Female, and an unsuffixed one. There is no
    /// forecast prefix and no scenario suffix. Code that pairs them with the MYS Above25 forecasts
    /// above has to match on the Age25 part of the name, because the sex labels differ.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdYearsAge25Male> SeriesEdYearsAge25Male { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdYearsAge25Female> SeriesEdYearsAge25Female { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdYearsAge25> SeriesEdYearsAge25 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastMYSMaleAbove25YRsIIASASSP1> SeriesForecastMYSMaleAbove25YRsIIASASSP1 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastMYSFemaleAbove25YRsIIASASSP1> SeriesForecastMYSFemaleAbove25YRsIIASASSP1 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastMYSBothSexesAbove25YRsIIASASSP1> SeriesForecastMYSBothSexesAbove25YRsIIASASSP1 { get; set; }

    /// <summary>
    /// Eight WBGA quality sets, read as a grid: level (Pri, Sec) by subject (Sci, Read, Math, All).
    /// Because the grid is complete, code that builds names from level and subject strings resolves
    /// all eight combinations here.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdQualPriSciAvgScrWBGA> SeriesEdQualPriSciAvgScrWBGA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdQualPriReadAvgScrWBGA> SeriesEdQualPriReadAvgScrWBGA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdQualPriMathAvgScrWBGA> SeriesEdQualPriMathAvgScrWBGA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdQualPriAllAvgScrWBGA> SeriesEdQualPriAllAvgScrWBGA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdQualSecSciAvgScrWBGA> SeriesEdQualSecSciAvgScrWBGA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdQualSecReadAvgScrWBGA> SeriesEdQualSecReadAvgScrWBGA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdQualSecMathAvgScrWBGA> SeriesEdQualSecMathAvgScrWBGA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdQualSecAllAvgScrWBGA> SeriesEdQualSecAllAvgScrWBGA { get; set; }

    /// <summary>
    /// Eight NAEK ratio sets on the same level grid. The subject order here is Math, Sci, Read, and
    /// the summary subject is called Total where the WBGA sets say All. A name-built lookup that
    /// works for the WBGA sets therefore needs Total, not All, in this group.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdQualPriMathRatioNAEK> SeriesEdQualPriMathRatioNAEK { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdQualPriSciRatioNAEK> SeriesEdQualPriSciRatioNAEK { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdQualPriReadRatioNAEK> SeriesEdQualPriReadRatioNAEK { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdQualPriTotalRatioNAEK> SeriesEdQualPriTotalRatioNAEK { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdQualSecMathRatioNAEK> SeriesEdQualSecMathRatioNAEK { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdQualSecSciRatioNAEK> SeriesEdQualSecSciRatioNAEK { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdQualSecReadRatioNAEK> SeriesEdQualSecReadRatioNAEK { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdQualSecTotalRatioNAEK> SeriesEdQualSecTotalRatioNAEK { get; set; }

    /// <summary>
    /// This is the lone attainment-share set, and its suffix is SSP2, whereas the MYS sets above
    /// end in SSP1. Code that picks scenario tables by suffix will not find this one under SSP1.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEdAttnShrMalePostSec15IIASASSP2> SeriesEdAttnShrMalePostSec15IIASASSP2 { get; set; }

    /// <summary>
    /// These Exo sets use the Series prefix plus an upper-case code for both the property and the
    /// type. This name-equals-type pattern continues through the IMAGE energy sets and breaks at
    /// GDPRPA.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesExoENDEM> SeriesExoENDEM { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesExoENPOTHRENEW> SeriesExoENPOTHRENEW { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesExoENPTOTAL> SeriesExoENPTOTAL { get; set; }

    /// <summary>
    /// Twelve IMAGE energy sets: three measures (FinalEnergyDemand,
    /// PrimaryEnergyNon_BiomassEnergyOthRenew, EnergyProdByTypeTotal), each repeated for four
    /// suffixes (LIFETP, TECHTP, REFTP, REF1P5C). Each suffix's three sets sit together, so adding
    /// a scenario means adding three adjacent properties with the new suffix on every measure.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesFinalEnergyDemandIMAGELIFETP> SeriesFinalEnergyDemandIMAGELIFETP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesPrimaryEnergyNon_BiomassEnergyOthRenewIMAGELIFETP> SeriesPrimaryEnergyNon_BiomassEnergyOthRenewIMAGELIFETP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnergyProdByTypeTotalIMAGELIFETP> SeriesEnergyProdByTypeTotalIMAGELIFETP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesFinalEnergyDemandIMAGETECHTP> SeriesFinalEnergyDemandIMAGETECHTP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesPrimaryEnergyNon_BiomassEnergyOthRenewIMAGETECHTP> SeriesPrimaryEnergyNon_BiomassEnergyOthRenewIMAGETECHTP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnergyProdByTypeTotalIMAGETECHTP> SeriesEnergyProdByTypeTotalIMAGETECHTP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesFinalEnergyDemandIMAGEREFTP> SeriesFinalEnergyDemandIMAGEREFTP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesPrimaryEnergyNon_BiomassEnergyOthRenewIMAGEREFTP> SeriesPrimaryEnergyNon_BiomassEnergyOthRenewIMAGEREFTP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnergyProdByTypeTotalIMAGEREFTP> SeriesEnergyProdByTypeTotalIMAGEREFTP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesFinalEnergyDemandIMAGEREF1P5C> SeriesFinalEnergyDemandIMAGEREF1P5C { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesPrimaryEnergyNon_BiomassEnergyOthRenewIMAGEREF1P5C> SeriesPrimaryEnergyNon_BiomassEnergyOthRenewIMAGEREF1P5C { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnergyProdByTypeTotalIMAGEREF1P5C> SeriesEnergyProdByTypeTotalIMAGEREF1P5C { get; set; }

    /// <summary>
    /// From here to RESORGASBGR, property names are short codes that differ from their entity type
    /// names. Here GDPRPA holds SeriesGDPCurDol. Code working from the property name and code
    /// working from the CLR type reach the same set by different strings, so renaming either side
    /// alone breaks matching for anything that relies on the other.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesGDPCurDol> GDPRPA { get; set; }

    /// <summary>
    /// Oil, gas and coal production each come as a pair: a plain code and a code ending in BP. The
    /// BP suffix appears in both the property and the type name, so within a pair the two names
    /// differ only by that suffix.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdOil> ENPOIL { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdOilBP> ENPOILBP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdGas> ENPGAS { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdGasBP> ENPGASBP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdCoal> ENPCOAL { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdCoalBP> ENPCOALBP { get; set; }

    /// <summary>
    /// ENPELEC holds SeriesEnConElec. The property uses the ENP production prefix while the type
    /// says Con. The same mismatch recurs in ENPHYDBP, ENPNUCBP, ENPPHOTO and ENPWIND, whose types
    /// are EnCon series. The prefix of a property name is therefore not a safe guide to whether its
    /// type is a production or consumption series.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnConElec> ENPELEC { get; set; }

    /// <summary>
    /// ENPHYD and ENPNUC hold types ending in IEA, yet their property names carry no IEA suffix. In
    /// the same way, ENPHYDBP and ENPNUCBP hold EnCon types rather than EnProd ones.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdHydroIEA> ENPHYD { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnConHydroBP> ENPHYDBP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdNuclearIEA> ENPNUC { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnConNucBP> ENPNUCBP { get; set; }

    /// <summary>
    /// ENPGEO, ENPSOLAR and ENPTIDEWAVE hold types without an IEA suffix. The IEA-suffixed
    /// production types for geothermal, solar and tide/wave come later, under ENPGEOIEA,
    /// ENPSOLARIEA and ENPTIDEWAVEIEA.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdGeoTherm> ENPGEO { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdSolar> ENPSOLAR { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdTideWave> ENPTIDEWAVE { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnConPhoto> ENPPHOTO { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnConWind> ENPWIND { get; set; }

    /// <summary>
    /// Six export sets, all with IEA types. The total is named ENX with no suffix. The five
    /// fuel-specific properties keep an IEA suffix but shorten fuel words: OILPR stands for the
    /// OilProducts type and NATGAS for NatGas.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnExportsTotalIEA> ENX { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnExportsCoalIEA> ENXCOALIEA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnExportsPeatIEA> ENXPEATIEA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnExportsOilIEA> ENXOILIEA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnExportsOilProductsIEA> ENXOILPRIEA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnExportsNatGasIEA> ENXNATGASIEA { get; set; }

    /// <summary>
    /// The import sets mirror the six exports, but their property names drop the IEA suffix while
    /// the types keep it. For example, ENMOILPROD holds SeriesEnImportsOilProductsIEA. An import
    /// name can therefore not be derived from the matching export name by swapping X for M.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnImportsTotalIEA> ENM { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnImportsCoalIEA> ENMCOAL { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnImportsPeatIEA> ENMPEAT { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnImportsOilIEA> ENMOIL { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnImportsOilProductsIEA> ENMOILPROD { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnImportsNatGasIEA> ENMNATGAS { get; set; }

    /// <summary>
    /// IEA production sets. The property word does not always follow the type word. ENPPHOTOIEA
    /// holds the SolarPhoto type and ENPSOLARIEA holds the SolarTherm type, so SOLAR here maps to
    /// thermal. ENPGASIEA holds the NatGas type.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdGeothermIEA> ENPGEOIEA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdSolarPhotoIEA> ENPPHOTOIEA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdSolarThermIEA> ENPSOLARIEA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdTideWaveOceanIEA> ENPTIDEWAVEIEA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdWindIEA> ENPWINDIEA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdBiodieselIEA> ENPBIODIESELIEA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdBiogasIEA> ENPBIOGASIEA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdCoalIEA> ENPCOALIEA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdOilIEA> ENPOILIEA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnProdNatGasIEA> ENPGASIEA { get; set; }

    /// <summary>
    /// Reserve sets use the RESER prefix, with oil and gas each split into a plain and a BP
    /// variant. Coal appears only as RESERCOALBP, and hydro only as plain RESERHYD.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnReserOil> RESEROIL { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnReserOilBP> RESEROILBP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnReserGas> RESERGAS { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnReserGasBP> RESERGASBP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnReserCoalBP> RESERCOALBP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnReserHyd> RESERHYD { get; set; }

    /// <summary>
    /// RESEROILBGR and RESERGASBGR keep the BGR suffix from their types. Later BGR reserve types,
    /// such as shale oil, heavy oil, shale gas and CBM, drop it from the property name. A BGR type
    /// therefore cannot be found by appending BGR to a property code.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnReserOilBGR> RESEROILBGR { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnReserGasBGR> RESERGASBGR { get; set; }

    /// <summary>
    /// Resource sets use the RESOR prefix. The first three hold USGS types under bare codes:
    /// RESOROIL, RESORNGL and RESORGAS. RESORCOAL holds SeriesEnResorCoalBGRBBOE, whose extra
    /// suffix does not appear in the property name.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnResorOilUSGS> RESOROIL { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnResorNGLUSGS> RESORNGL { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnResorGasUSGS> RESORGAS { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnResorCoalBGRBBOE> RESORCOAL { get; set; }

    /// <summary>
    /// From here, resource and reserve sets alternate rather than staying grouped by prefix.
    /// RESOROILSANDSBGR and RESEROILSANDSBGR keep the BGR suffix, while the shale and heavy oil
    /// pairs that follow drop it.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnResorOilSandsBGR> RESOROILSANDSBGR { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnReserOilSandsBGR> RESEROILSANDSBGR { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnReserShaleOilBGR> RESERSHALEOIL { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnResorShaleOilBGR> RESORSHALEOIL { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnReserHeavyOilBGR> RESERHEAVYOIL { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnResorHeavyOilBGR> RESORHEAVYOIL { get; set; }

    /// <summary>
    /// RESOROILBGR holds the BGR oil resource type. It is distinct from RESOROIL above, which holds
    /// the USGS oil resource type. Both are oil resource sets, and only the suffix tells them
    /// apart.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnResorOilBGR> RESOROILBGR { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnResorShaleGasBGR> RESORSHALEGAS { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnReserShaleGasBGR> RESERSHALEGAS { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnResorCBMBGR> RESORCBM { get; set; }

    /// <summary>
    /// RESORRENEW is the only renewables entry among the reserve and resource sets. Its type has no
    /// source suffix, and it sits between the two CBM sets.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnResorRenew> RESORRENEW { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnReserCBMBGR> RESERCBM { get; set; }

    /// <summary>
    /// RESORTIGHTGAS has no RESER counterpart among these sets. RESORGASBGR, holding the BGR gas
    /// resource type, is separate from RESORGAS, which holds the USGS type.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnResorTightGasBGR> RESORTIGHTGAS { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnResorGasBGR> RESORGASBGR { get; set; }

    /// <summary>
    /// Property names equal type names again from here to the end of the class.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesExoENVTPCHG> SeriesExoENVTPCHG { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesExoENVPRCHG> SeriesExoENVPRCHG { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesExoCARANN> SeriesExoCARANN { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesExoCOOKSTOVESTRADITIONAL> SeriesExoCOOKSTOVESTRADITIONAL { get; set; }

    /// <summary>
    /// Carbon emission sets for the four IMAGE suffixes, with the same suffixes as the IMAGE energy
    /// sets above: LIFETP, TECHTP, REFTP, REF1P5C.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEmissionsCarbonIMAGELIFETP> SeriesEmissionsCarbonIMAGELIFETP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEmissionsCarbonIMAGETECHTP> SeriesEmissionsCarbonIMAGETECHTP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEmissionsCarbonIMAGEREFTP> SeriesEmissionsCarbonIMAGEREFTP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEmissionsCarbonIMAGEREF1P5C> SeriesEmissionsCarbonIMAGEREF1P5C { get; set; }

    /// <summary>
    /// The cookstove sets use the suffixes LIFETP, TECHTP, REF and 1P5C. The last two differ from
    /// the REFTP and REF1P5C used by the emission and energy sets. Code that pairs cookstove data
    /// with those sets by suffix needs an explicit mapping for these two.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesCookstovesIMAGELIFETP> SeriesCookstovesIMAGELIFETP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesCookstovesIMAGETECHTP> SeriesCookstovesIMAGETECHTP { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesCookstovesIMAGEREF> SeriesCookstovesIMAGEREF { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesCookstovesIMAGE1P5C> SeriesCookstovesIMAGE1P5C { get; set; }

    /// <summary>
    /// Fourteen precipitation-change forecasts. The first two carry an unw suffix: MedianRCP60unw
    /// and FLATunw. Three blocks of four follow, P90, P10 and Median, each covering RCP26, RCP45,
    /// RCP60 and RCP85. MedianRCP60unw and MedianRCP60 are separate sets.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvPrecipitationChgMedianRCP60unw> SeriesForecastEnvPrecipitationChgMedianRCP60unw { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvPrecipitationChgFLATunw> SeriesForecastEnvPrecipitationChgFLATunw { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvPrecipitationChgP90RCP26> SeriesForecastEnvPrecipitationChgP90RCP26 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvPrecipitationChgP90RCP45> SeriesForecastEnvPrecipitationChgP90RCP45 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvPrecipitationChgP90RCP60> SeriesForecastEnvPrecipitationChgP90RCP60 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvPrecipitationChgP90RCP85> SeriesForecastEnvPrecipitationChgP90RCP85 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvPrecipitationChgP10RCP26> SeriesForecastEnvPrecipitationChgP10RCP26 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvPrecipitationChgP10RCP45> SeriesForecastEnvPrecipitationChgP10RCP45 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvPrecipitationChgP10RCP60> SeriesForecastEnvPrecipitationChgP10RCP60 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvPrecipitationChgP10RCP85> SeriesForecastEnvPrecipitationChgP10RCP85 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvPrecipitationChgMedianRCP26> SeriesForecastEnvPrecipitationChgMedianRCP26 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvPrecipitationChgMedianRCP45> SeriesForecastEnvPrecipitationChgMedianRCP45 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvPrecipitationChgMedianRCP60> SeriesForecastEnvPrecipitationChgMedianRCP60 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvPrecipitationChgMedianRCP85> SeriesForecastEnvPrecipitationChgMedianRCP85 { get; set; }

    /// <summary>
    /// SeriesForecastEnvTempMedianRCP45 has no Chg in its name, unlike every temperature set after
    /// it. It is a separate set from SeriesForecastEnvTempChgMedianRCP45.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvTempMedianRCP45> SeriesForecastEnvTempMedianRCP45 { get; set; }

    /// <summary>
    /// Temperature-change forecasts follow the same P90 and P10 blocks over RCP26 to RCP85. In the
    /// Median block that follows, each RCP is declared twice: plain, then with an MA suffix. That
    /// block therefore has eight sets instead of four.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvTempChgP90RCP26> SeriesForecastEnvTempChgP90RCP26 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvTempChgP90RCP45> SeriesForecastEnvTempChgP90RCP45 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvTempChgP90RCP60> SeriesForecastEnvTempChgP90RCP60 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvTempChgP90RCP85> SeriesForecastEnvTempChgP90RCP85 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvTempChgP10RCP26> SeriesForecastEnvTempChgP10RCP26 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvTempChgP10RCP45> SeriesForecastEnvTempChgP10RCP45 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvTempChgP10RCP60> SeriesForecastEnvTempChgP10RCP60 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvTempChgP10RCP85> SeriesForecastEnvTempChgP10RCP85 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvTempChgMedianRCP26> SeriesForecastEnvTempChgMedianRCP26 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvTempChgMedianRCP26MA> SeriesForecastEnvTempChgMedianRCP26MA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvTempChgMedianRCP45> SeriesForecastEnvTempChgMedianRCP45 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvTempChgMedianRCP45MA> SeriesForecastEnvTempChgMedianRCP45MA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvTempChgMedianRCP60> SeriesForecastEnvTempChgMedianRCP60 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvTempChgMedianRCP60MA> SeriesForecastEnvTempChgMedianRCP60MA { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvTempChgMedianRCP85> SeriesForecastEnvTempChgMedianRCP85 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvTempChgMedianRCP85MA> SeriesForecastEnvTempChgMedianRCP85MA { get; set; }

    /// <summary>
    /// Sixteen land-temperature forecasts: the percentiles P90, P10 and Median, plus a Mean block.
    /// Each has four sets for RCP26, RCP45, RCP60 and RCP85. Mean appears only in this group, not
    /// in the precipitation or temperature-change groups.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvWTempLandP90RCP26> SeriesForecastEnvWTempLandP90RCP26 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvWTempLandP90RCP45> SeriesForecastEnvWTempLandP90RCP45 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvWTempLandP90RCP60> SeriesForecastEnvWTempLandP90RCP60 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvWTempLandP90RCP85> SeriesForecastEnvWTempLandP90RCP85 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvWTempLandP10RCP26> SeriesForecastEnvWTempLandP10RCP26 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvWTempLandP10RCP45> SeriesForecastEnvWTempLandP10RCP45 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvWTempLandP10RCP60> SeriesForecastEnvWTempLandP10RCP60 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvWTempLandP10RCP85> SeriesForecastEnvWTempLandP10RCP85 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvWTempLandMedianRCP26> SeriesForecastEnvWTempLandMedianRCP26 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvWTempLandMedianRCP45> SeriesForecastEnvWTempLandMedianRCP45 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvWTempLandMedianRCP60> SeriesForecastEnvWTempLandMedianRCP60 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvWTempLandMedianRCP85> SeriesForecastEnvWTempLandMedianRCP85 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvWTempLandMeanRCP26> SeriesForecastEnvWTempLandMeanRCP26 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvWTempLandMeanRCP45> SeriesForecastEnvWTempLandMeanRCP45 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvWTempLandMeanRCP60> SeriesForecastEnvWTempLandMeanRCP60 { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesForecastEnvWTempLandMeanRCP85> SeriesForecastEnvWTempLandMeanRCP85 { get; set; }

    /// <summary>
    /// These sets have no Forecast prefix, so their names do not follow the Forecast naming pattern
    /// used above. They include unprefixed counterparts to the forecast sets:
    /// SeriesEnvPrecipitationChg and SeriesEnvAvgAnnTempChg.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnvPMWDI> SeriesEnvPMWDI { get; set; }

    /// <summary>
    /// SeriesEmissionsCarbonCDIAC shares the EmissionsCarbon stem with the four IMAGE emission
    /// sets. It ends in CDIAC rather than an IMAGE scenario suffix.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEmissionsCarbonCDIAC> SeriesEmissionsCarbonCDIAC { get; set; }

    /// <summary>
    /// Two solid-fuel sets: a plain one and one suffixed Improved. Their names match the types.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnvSolidFuels> SeriesEnvSolidFuels { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnvSolidFuelsImproved> SeriesEnvSolidFuelsImproved { get; set; }

    /// <summary>
    /// The precipitation and temperature sets here come as level and change pairs.
    /// SeriesEnvPrecipitation pairs with SeriesEnvPrecipitationChg, and SeriesEnvAvgAnnTemp pairs
    /// with SeriesEnvAvgAnnTempChg. The change set of each pair is declared apart from its level
    /// set.
    /// </summary>
    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnvPrecipitation> SeriesEnvPrecipitation { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnvAvgAnnTempChg> SeriesEnvAvgAnnTempChg { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnvAvgAnnTemp> SeriesEnvAvgAnnTemp { get; set; }

    protected virtual Microsoft.EntityFrameworkCore.DbSet<IFs.Data.SeriesEnvPrecipitationChg> SeriesEnvPrecipitationChg { get; set; }
}
