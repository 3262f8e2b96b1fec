/*
 * Maps historical and scenario country series tables onto an Entity Framework Core context over
 * SQLite and reads them back with raw SQL instead of LINQ queries. Each series is a DbSet of its
 * own row type. The read methods take a series name and resolve it to an entity type with
 * GetModelType, then check the requested column names against FindFields before building the
 * query. GetYears turns all-digit column names into years, SliceSeries streams one column per
 * country, and DiceSeries streams several columns per country in the order asked. Both readers
 * share the context's single database connection, opening it if it is closed and leaving it open
 * afterwards.
 */
namespace IFs.Data
{
    using System;
    using Microsoft.EntityFrameworkCore;
    using Microsoft.Data.Sqlite;
    using NLog;
    using System.Text;
    using System.ComponentModel.Design;
    using Microsoft.Extensions.DependencyInjection;
    using System.Data.Odbc;
    using System.Collections.Generic;
    using System.Data;
    using System.Diagnostics;
    using System.Linq;

    internal partial class IFsHistSeriesContext : DbContext
    {
        #region exogenousseries
        /// <summary>
        /// Each series table is registered as its own DbSet of a distinct row type. The properties
        /// are protected and virtual, so code outside the class and its subclasses reaches the data
        /// only through the read methods below.
        /// </summary>
        protected virtual DbSet<SeriesExoBIRTHS> SeriesExoBIRTHS
        {
            get; set;
        }
        protected virtual DbSet<SeriesExoMIGRATER> SeriesExoMIGRATER
        {
            get; set;
        }
        protected virtual DbSet<SeriesExoMIGRATEOUT> SeriesExoMIGRATEOUT
        {
            get; set;
        }
        protected virtual DbSet<SeriesExoMIGRATEIN> SeriesExoMIGRATEIN
        {
            get; set;
        }
        protected virtual DbSet<SeriesExoDEATHS> SeriesExoDEATHS
        {
            get; set;
        }
        protected virtual DbSet<SeriesExoPOPURBAN> SeriesExoPOPURBAN
        {
            get; set;
        }
        protected virtual DbSet<SeriesExoTFR> SeriesExoTFR
        {
            get; set;
        }

        /// <summary>
        /// Every row type in this region has its own table, even where two sets look alike by name,
        /// such as SeriesExoPOP here and POP further down.
        /// </summary>
        protected virtual DbSet<SeriesExoPOP> SeriesExoPOP
        {
            get; set;
        }


        #endregion exogenous series

        #region other

        /// <summary>
        /// These sets stand alone rather than forming the numbered families of the next region.
        /// </summary>
        protected virtual DbSet<SeriesForecastPopNMacedonia> SeriesForecastPopNMacedonia
        {
            get; set;
        }

        protected virtual DbSet<SeriesPopulationmillionsIMAGELIFETP> SeriesPopulationmillionsIMAGELIFETP
        {
            get; set;
        }

        protected virtual DbSet<SeriesPopulationmillionsIMAGETECHTP> SeriesPopulationmillionsIMAGETECHTP
        {
            get; set;
        }

        protected virtual DbSet<SeriesPopulationmillionsIMAGEREFTP> SeriesPopulationmillionsIMAGEREFTP
        {
            get; set;
        }

        protected virtual DbSet<SeriesPopulationmillionsIMAGEREF1P5C> SeriesPopulationmillionsIMAGEREF1P5C
        {
            get; set;
        }
        #endregion other

        #region iiasa scenarios
        /// <summary>
        /// The scenario sets come in parallel families numbered 1 to 5. Population, fertility,
        /// urban share, births, deaths and migration sets exist for every family, while the
        /// schooling (MYS) sets appear only for families 2 to 5.
        /// </summary>
        protected virtual DbSet<SeriesForecastPopIIASASSP1Rev23> SeriesForecastPopIIASASSP1Rev23 { get; set; }

        protected virtual DbSet<SeriesForecastPopIIASASSP2Rev23> SeriesForecastPopIIASASSP2Rev23 { get; set; }
        protected virtual DbSet<SeriesForecastPopIIASASSP3Rev23> SeriesForecastPopIIASASSP3Rev23 { get; set; }

        protected virtual DbSet<SeriesForecastPopIIASASSP4Rev23> SeriesForecastPopIIASASSP4Rev23 { get; set; }
        protected virtual DbSet<SeriesForecastPopIIASASSP5Rev23> SeriesForecastPopIIASASSP5Rev23 { get; set; }

        /// <summary>
        /// Property names in this block do not always match the row type, for example
        /// MARRIEDFEMSHR_Age15_19 holds SeriesMarriageRatesWomen15to19 rows. Keep that in mind when
        /// choosing the seriesName passed to the read methods.
        /// </summary>
        protected virtual DbSet<SeriesMarriageRatesWomen15to19> MARRIEDFEMSHR_Age15_19 { get; set; }
        protected virtual DbSet<SeriesMarriageRatesWomen20to24> MARRIEDFEMSHR_Age20_24 { get; set; }
        protected virtual DbSet<SeriesForecastTotFertilityIIASASSP1> SeriesForecastTotFertilityIIASASSP1 { get; set; }
        protected virtual DbSet<SeriesForecastPopUrbanShrNCARSSP1> SeriesForecastPopUrbanShrNCARSSP1 { get; set; }
        protected virtual DbSet<SeriesForecastBirthsIIASASSP1> SeriesForecastBirthsIIASASSP1 { get; set; }
        protected virtual DbSet<SeriesForecastDeathsIIASASSP1> SeriesForecastDeathsIIASASSP1 { get; set; }


        protected virtual DbSet<SeriesForecastPopIIASASSP1> SeriesForecastPopIIASASSP1 { get; set; }
        protected virtual DbSet<SeriesForecastTotFertilityIIASASSP2> SeriesForecastTotFertilityIIASASSP2 { get; set; }
        protected virtual DbSet<SeriesForecastPopUrbanShrNCARSSP2> SeriesForecastPopUrbanShrNCARSSP2 { get; set; }
        protected virtual DbSet<SeriesForecastMYSMaleAbove15YRsIIASASSP2> SeriesForecastMYSMaleAbove15YRsIIASASSP2 { get; set; }
        protected virtual DbSet<SeriesForecastMYSFemaleAbove15YRsIIASASSP2> SeriesForecastMYSFemaleAbove15YRsIIASASSP2 { get; set; }
        protected virtual DbSet<SeriesForecastMYSBothSexesAbove15YRsIIASASSP2> SeriesForecastMYSBothSexesAbove15YRsIIASASSP2 { get; set; }
        protected virtual DbSet<SeriesForecastMYSMaleAbove25YRsIIASASSP2> SeriesForecastMYSMaleAbove25YRsIIASASSP2 { get; set; }
        protected virtual DbSet<SeriesForecastMYSFemaleAbove25YRsIIASASSP2> SeriesForecastMYSFemaleAbove25YRsIIASASSP2 { get; set; }
        protected virtual DbSet<SeriesForecastMYSBothSexesAbove25YRsIIASASSP2> SeriesForecastMYSBothSexesAbove25YRsIIASASSP2 { get; set; }
        protected virtual DbSet<SeriesForecastBirthsIIASASSP2> SeriesForecastBirthsIIASASSP2 { get; set; }
        protected virtual DbSet<SeriesForecastDeathsIIASASSP2> SeriesForecastDeathsIIASASSP2 { get; set; }

        protected virtual DbSet<SeriesForecastPopIIASASSP2> SeriesForecastPopIIASASSP2 { get; set; }
        protected virtual DbSet<SeriesForecastTotFertilityIIASASSP3> SeriesForecastTotFertilityIIASASSP3 { get; set; }
        protected virtual DbSet<SeriesForecastPopUrbanShrNCARSSP3> SeriesForecastPopUrbanShrNCARSSP3 { get; set; }
        protected virtual DbSet<SeriesForecastBirthsIIASASSP3> SeriesForecastBirthsIIASASSP3 { get; set; }
        protected virtual DbSet<SeriesForecastDeathsIIASASSP3> SeriesForecastDeathsIIASASSP3 { get; set; }

        protected virtual DbSet<SeriesForecastPopIIASASSP3> SeriesForecastPopIIASASSP3 { get; set; }
        protected virtual DbSet<SeriesForecastTotFertilityIIASASSP4> SeriesForecastTotFertilityIIASASSP4 { get; set; }
        protected virtual DbSet<SeriesForecastPopUrbanShrNCARSSP4> SeriesForecastPopUrbanShrNCARSSP4 { get; set; }
        protected virtual DbSet<SeriesForecastMYSMaleAbove15YRsIIASASSP4> SeriesForecastMYSMaleAbove15YRsIIASASSP4 { get; set; }
        protected virtual DbSet<SeriesForecastMYSFemaleAbove15YRsIIASASSP4> SeriesForecastMYSFemaleAbove15YRsIIASASSP4 { get; set; }
        protected virtual DbSet<SeriesForecastMYSBothSexesAbove15YRsIIASASSP4> SeriesForecastMYSBothSexesAbove15YRsIIASASSP4 { get; set; }
        protected virtual DbSet<SeriesForecastMYSMaleAbove25YRsIIASASSP4> SeriesForecastMYSMaleAbove25YRsIIASASSP4 { get; set; }
        protected virtual DbSet<SeriesForecastMYSFemaleAbove25YRsIIASASSP4> SeriesForecastMYSFemaleAbove25YRsIIASASSP4 { get; set; }
        protected virtual DbSet<SeriesForecastMYSBothSexesAbove25YRsIIASASSP4> SeriesForecastMYSBothSexesAbove25YRsIIASASSP4 { get; set; }

        /// <summary>
        /// Named after an indicator rather than its row type SeriesGenderManagersFemaleShare, like
        /// the marriage sets above.
        /// </summary>
        protected virtual DbSet<SeriesGenderManagersFemaleShare> WOMENINLEADERSHIP { get; set; }

        protected virtual DbSet<SeriesForecastBirthsIIASASSP4> SeriesForecastBirthsIIASASSP4 { get; set; }
        protected virtual DbSet<SeriesForecastDeathsIIASASSP4> SeriesForecastDeathsIIASASSP4 { get; set; }

        protected virtual DbSet<SeriesForecastPopIIASASSP4> SeriesForecastPopIIASASSP4 { get; set; }
        protected virtual DbSet<SeriesForecastTotFertilityIIASASSP5> SeriesForecastTotFertilityIIASASSP5 { get; set; }
        protected virtual DbSet<SeriesForecastPopUrbanShrNCARSSP5> SeriesForecastPopUrbanShrNCARSSP5 { get; set; }
        protected virtual DbSet<SeriesForecastMYSMaleAbove15YRsIIASASSP5> SeriesForecastMYSMaleAbove15YRsIIASASSP5 { get; set; }
        protected virtual DbSet<SeriesForecastMYSFemaleAbove15YRsIIASASSP5> SeriesForecastMYSFemaleAbove15YRsIIASASSP5 { get; set; }
        protected virtual DbSet<SeriesForecastMYSBothSexesAbove15YRsIIASASSP5> SeriesForecastMYSBothSexesAbove15YRsIIASASSP5 { get; set; }
        protected virtual DbSet<SeriesForecastMYSMaleAbove25YRsIIASASSP5> SeriesForecastMYSMaleAbove25YRsIIASASSP5 { get; set; }
        protected virtual DbSet<SeriesForecastMYSFemaleAbove25YRsIIASASSP5> SeriesForecastMYSFemaleAbove25YRsIIASASSP5 { get; set; }
        protected virtual DbSet<SeriesForecastMYSBothSexesAbove25YRsIIASASSP5> SeriesForecastMYSBothSexesAbove25YRsIIASASSP5 { get; set; }
        protected virtual DbSet<SeriesForecastBirthsIIASASSP5> SeriesForecastBirthsIIASASSP5 { get; set; }
        protected virtual DbSet<SeriesForecastDeathsIIASASSP5> SeriesForecastDeathsIIASASSP5 { get; set; }

        protected virtual DbSet<SeriesForecastPopIIASASSP5> SeriesForecastPopIIASASSP5 { get; set; }
        /// <summary>
        /// Net migration, migration-in and migration-out rates each have one set per family 1 to 5.
        /// The schooling sets for family 3 follow them here instead of sitting beside the other
        /// family 3 sets.
        /// </summary>
        protected virtual DbSet<SeriesForecastNetMigrationRateIIASASSP1> SeriesForecastNetMigrationRateIIASASSP1 { get; set; }
        protected virtual DbSet<SeriesForecastNetMigrationRateIIASASSP2> SeriesForecastNetMigrationRateIIASASSP2 { get; set; }
        protected virtual DbSet<SeriesForecastNetMigrationRateIIASASSP3> SeriesForecastNetMigrationRateIIASASSP3 { get; set; }
        protected virtual DbSet<SeriesForecastNetMigrationRateIIASASSP4> SeriesForecastNetMigrationRateIIASASSP4 { get; set; }
        protected virtual DbSet<SeriesForecastNetMigrationRateIIASASSP5> SeriesForecastNetMigrationRateIIASASSP5 { get; set; }
        protected virtual DbSet<SeriesForecastMYSMaleAbove25YRsIIASASSP3> SeriesForecastMYSMaleAbove25YRsIIASASSP3 { get; set; }
        protected virtual DbSet<SeriesForecastMYSFemaleAbove25YRsIIASASSP3> SeriesForecastMYSFemaleAbove25YRsIIASASSP3 { get; set; }
        protected virtual DbSet<SeriesForecastMYSBothSexesAbove25YRsIIASASSP3> SeriesForecastMYSBothSexesAbove25YRsIIASASSP3 { get; set; }
        protected virtual DbSet<SeriesForecastMYSFemaleAbove15YRsIIASASSP3> SeriesForecastMYSFemaleAbove15YRsIIASASSP3 { get; set; }
        protected virtual DbSet<SeriesForecastMYSMaleAbove15YRsIIASASSP3> SeriesForecastMYSMaleAbove15YRsIIASASSP3 { get; set; }
        protected virtual DbSet<SeriesForecastMYSBothSexesAbove15YRsIIASASSP3> SeriesForecastMYSBothSexesAbove15YRsIIASASSP3 { get; set; }
        protected virtual DbSet<SeriesForecastMigrationRateINIIASASSP1> SeriesForecastMigrationRateINIIASASSP1 { get; set; }
        protected virtual DbSet<SeriesForecastMigrationRateINIIASASSP2> SeriesForecastMigrationRateINIIASASSP2 { get; set; }
        protected virtual DbSet<SeriesForecastMigrationRateINIIASASSP3> SeriesForecastMigrationRateINIIASASSP3 { get; set; }
        protected virtual DbSet<SeriesForecastMigrationRateINIIASASSP4> SeriesForecastMigrationRateINIIASASSP4 { get; set; }
        protected virtual DbSet<SeriesForecastMigrationRateINIIASASSP5> SeriesForecastMigrationRateINIIASASSP5 { get; set; }
        protected virtual DbSet<SeriesForecastMigrationRateOUTIIASASSP1> SeriesForecastMigrationRateOUTIIASASSP1 { get; set; }
        protected virtual DbSet<SeriesForecastMigrationRateOUTIIASASSP2> SeriesForecastMigrationRateOUTIIASASSP2 { get; set; }
        protected virtual DbSet<SeriesForecastMigrationRateOUTIIASASSP3> SeriesForecastMigrationRateOUTIIASASSP3 { get; set; }
        protected virtual DbSet<SeriesForecastMigrationRateOUTIIASASSP4> SeriesForecastMigrationRateOUTIIASASSP4 { get; set; }
        protected virtual DbSet<SeriesForecastMigrationRateOUTIIASASSP5> SeriesForecastMigrationRateOUTIIASASSP5 { get; set; }
        /// <summary>
        /// Unlike the sets above, these migration sets carry no family number and have one table
        /// each.
        /// </summary>
        protected virtual DbSet<SeriesForecastMigrantRateIn> SeriesForecastMigrantRateIn { get; set; }
        protected virtual DbSet<SeriesForecastMigrantRateOut> SeriesForecastMigrantRateOut { get; set; }
        protected virtual DbSet<SeriesForecastMigrantStockIn> SeriesForecastMigrantStockIn { get; set; }
        protected virtual DbSet<SeriesForecastMigrantStockOut> SeriesForecastMigrantStockOut { get; set; }
        protected virtual DbSet<SeriesForecastMigrantFlowIn> SeriesForecastMigrantFlowIn { get; set; }
        protected virtual DbSet<SeriesForecastMigrantFlowOut> SeriesForecastMigrantFlowOut { get; set; }
        protected virtual DbSet<SeriesLaborInformalTotalAllWorldBank> SeriesLaborInformalTotalAllWorldBank { get; set; }

        /// <summary>
        /// The naming below mixes styles: aiddon is lower case, AIDREC and POP are short upper-case
        /// codes, and others keep the full row type name. Renaming a property changes the name it
        /// is registered under.
        /// </summary>
        protected virtual DbSet<SeriesAidDon> aiddon { get; set; }
        protected virtual DbSet<SeriesAidRec> AIDREC { get; set; }
        protected virtual DbSet<SeriesEdBasicEnrollGrossTotal> EDBASENRG_Total { get; set; }
        protected virtual DbSet<SeriesEdBasicEnrollGrossMale> EDBASENRG_Male { get; set; }
        protected virtual DbSet<SeriesEdBasicEnrollGrossFemale> EDBASENRG_Female { get; set; }
        protected virtual DbSet<SeriesGDP2011> GDP2011 { get; set; }
        protected virtual DbSet<SeriesGDP2017> GDP2017 { get; set; }
        protected virtual DbSet<SeriesGDP2000PCPPP> SeriesGDP2000PCPPP { get; set; }
        protected virtual DbSet<SeriesGDP2005PCPPP> SeriesGDP2005PCPPP { get; set; }
        /// <summary>
        /// GDPPCP2011 and GDPPCP2017 hold the per-capita PPP row types, while GDP2011 and GDP2017
        /// hold the plain GDP types.
        /// </summary>
        protected virtual DbSet<SeriesGDP2011PCPPP> GDPPCP2011 { get; set; }
        protected virtual DbSet<SeriesGDP2017PCPPP> GDPPCP2017 { get; set; }
        protected virtual DbSet<SeriesLandArea> LANDAREA { get; set; }

        protected virtual DbSet<SeriesPopulation> POP { get; set; }
        protected virtual DbSet<SeriesTFR> TFR { get; set; }
        protected virtual DbSet<SeriesTFRMedUNPD> TFRMedUNPD { get; set; }
        protected virtual DbSet<SeriesInfMortRateIHME> INFMOR { get; set; }
        protected virtual DbSet<SeriesMATMORTRATIO> MATMORTRATIO { get; set; }
        protected virtual DbSet<SeriesAvgAgeAtFirstMarriageMenWB> AGEOFMARRIAGE_Male { get; set; }
        protected virtual DbSet<SeriesAvgAgeAtFirstMarriageMenUN> SeriesAvgAgeAtFirstMarriageMenUN { get; set; }
        protected virtual DbSet<SeriesAvgAgeAtFirstMarriageWomenWB> AGEOFMARRIAGE_Female { get; set; }
        protected virtual DbSet<SeriesAvgAgeAtFirstMarriageWomenUN> SeriesAvgAgeAtFirstMarriageWomenUN { get; set; }
        protected virtual DbSet<SeriesGenderUnpaidDomesticWorkTimeFemale> UNPAIDLABOR_Female { get; set; }
        protected virtual DbSet<SeriesGenderUnpaidDomesticWorkTimeMale> UNPAIDLABOR_Male { get; set; }
        protected virtual DbSet<SeriesFoodInsecPopModFemaleFIES> FOODINSECURITY_Female { get; set; }
        protected virtual DbSet<SeriesFoodInsecPopModMaleFIES> FOODINSECURITY_Male { get; set; }
        protected virtual DbSet<SeriesLifeExpectIHMEMaleHistOnly> LIFEXP_Male { get; set; }
        protected virtual DbSet<SeriesLifeExpectIHMEFemaleHistOnly> LIFEXP_Female { get; set; }
        protected virtual DbSet<SeriesCONTRUSE> CONTRUSE { get; set; }
        protected virtual DbSet<SeriesILIT> ILIT { get; set; }
        protected virtual DbSet<SeriesLIT> LIT { get; set; }
        protected virtual DbSet<SeriesLAPOPR> LAPOPR { get; set; }
        protected virtual DbSet<SeriesFEMSHRLAB> FEMSHRLAB { get; set; }
        protected virtual DbSet<SeriesLABPARR_Female> LABPARR_Female { get; set; }
        protected virtual DbSet<SeriesLABPARR_Male> LABPARR_Male { get; set; }
        protected virtual DbSet<SeriesLABPARR_Total> LABPARR_Total { get; set; }
        protected virtual DbSet<SeriesLABUNEMPR> LABUNEMPR { get; set; }
        protected virtual DbSet<SeriesLABWAGESEXRAT> LABWAGESEXRAT { get; set; }
        protected virtual DbSet<SeriesLABINFORMSHR> LABINFORMSHR { get; set; }
        protected virtual DbSet<SeriesLabInfPcntNAgFem> LabInfPcntNAgFem { get; set; }
        protected virtual DbSet<SeriesLabInfPcntNAgMale> LabInfPcntNAgMale { get; set; }

        #endregion iiasa scenarios
        #region dataextensions
        /// <summary>
        /// Returns the numeric column names of a series as years. Only columns made entirely of
        /// digits are kept and parsed, so a column named 2015 yields 2015 and Country is dropped.
        /// This is not an iterator: the model lookup and FindFields run at call time, while the
        /// filter and parse run lazily each time the result is enumerated. A digit-only name above
        /// 32767 would make short.Parse throw during enumeration.
        /// </summary>
        public IEnumerable<short> GetYears(string seriesName)
        {
            var modelType = this.GetModelType(seriesName);
            if (modelType == null)
            {
                // An unknown series gives an empty sequence instead of an exception.
                // Debug.WriteLine is compiled only into debug builds, so release builds report
                // nothing here.
                Debug.WriteLine($"Entity '{seriesName}' does not exist.");
                return Enumerable.Empty<short>();
            }
            else
                return this.FindFields(modelType)
                    .Where(col => col.All(char.IsDigit))
                    .Select(col => short.Parse(col));
        }

        /// <summary>
        /// Streams one (country, value) pair per table row for a single column. Because this is an
        /// iterator, nothing runs before the first MoveNext, not even the series lookup. The
        /// command and reader stay open while the caller enumerates and are disposed when
        /// enumeration finishes or the enumerator is disposed.
        /// </summary>
        public IEnumerable<KeyValuePair<string, float?>> SliceSeries(string seriesName, string fieldName)
        {
            var modelType = this.GetModelType(seriesName);
            if (modelType == null)
            {
                Debug.WriteLine($"Entity '{seriesName}' does not exist.");
                yield break;
            }
            else
            {
                // Uses the context's own connection rather than a new one, and opens it only when
                // it is closed. That covers the case where EF Core already holds it open. It is
                // not closed here, so it stays open after the read.
                var conn = this.Database.GetDbConnection();
                if (conn.State == ConnectionState.Closed)
                    conn.Open();

                using (var cmd = conn.CreateCommand())
                {
                    // The table name comes from the EF model mapping of the resolved type, not
                    // from seriesName, so it follows whatever table name the entity is mapped to.
                    var entityType = this.Model.FindEntityType(modelType);
                    var tableName = entityType.GetTableName();
                    // The column name goes straight into the SQL text, because identifiers can't
                    // be passed as parameters. It is therefore checked against FindFields first. A
                    // name not in the list becomes a NULL projection instead, so every country row
                    // still comes back, each with a null value.
                    if (this.FindFields(modelType).Contains(fieldName))
                        cmd.CommandText = $"SELECT [Country] AS [Country], [{fieldName}] AS [Value] FROM [{tableName}]";
                    else
                    {
                        Debug.WriteLine($"Field '{tableName}.{fieldName}' does not exist.");
                        cmd.CommandText = $"SELECT [Country] AS [Country], NULL AS [Value] FROM [{tableName}]";
                    }

                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Ordinal 0 is always Country, because both query shapes select it
                            // first.
                            var key = reader.GetString(0);
                            float? value = null;
                            // NULL cells, including every row of the NULL projection for an
                            // unknown column, become null rather than 0. That keeps missing data
                            // distinct from a real zero. Present values are read as
                            // single-precision floats.
                            if (!reader.IsDBNull(1))
                                value = reader.GetFloat(1);
                            yield return new KeyValuePair<string, float?>(key, value);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Works like SliceSeries but for several columns at once. Each row yields the country and
        /// an array with one slot per requested name, in fieldNames order. Example: fieldNames
        /// {"2000", "abc"} on a table without abc gives SELECT [Country] AS [Country], [2000] AS
        /// [2000], NULL FROM [table] and rows like ("X", {1.5, null}).
        /// </summary>
        public IEnumerable<KeyValuePair<string, float?[]>> DiceSeries(string seriesName, params string[] fieldNames)
        {
            var modelType = this.GetModelType(seriesName);
            if (modelType == null)
            {
                Debug.WriteLine($"Entity '{seriesName}' does not exist.");
                yield break;
            }
            else
            {
                // Same connection handling as SliceSeries: opened only when closed and left open
                // afterwards.
                var conn = this.Database.GetDbConnection();
                if (conn.State == ConnectionState.Closed)
                    conn.Open();

                using (var cmd = conn.CreateCommand())
                {
                    var entityType = this.Model.FindEntityType(modelType);
                    var tableName = entityType.GetTableName();
                    // The known field list is fetched once and reused for every requested name in
                    // the projection.
                    var fieldList = this.FindFields(modelType);
                    // Unknown names become a bare NULL column instead of being dropped. This keeps
                    // reader ordinal i + 1 lined up with fieldNames[i], so the value array never
                    // shifts. Each known name is aliased to itself.
                    var projection = string.Join(", ", fieldNames.Select(
                        f =>
                    {
                        if (fieldList.Contains(f))
                            return $"[{f}] AS [{f}]";
                        else
                        {
                            Debug.WriteLine($"Field '{tableName}.{f}' does not exist.");
                            return "NULL";
                        }
                    }));
                    // Country is placed first so that the value columns start at ordinal 1.
                    cmd.CommandText = $"SELECT [Country] AS [Country], {projection} FROM [{tableName}]";

                    using (var reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var key = reader.GetString(0);

                            // Ordinal i + 1 skips the Country column. ToArray reads all values
                            // while the reader is still on this row; a lazy sequence would read
                            // them only after Read had moved on.
                            var values = fieldNames.Select((f, i) =>
                            {
                                if (!reader.IsDBNull(i + 1))
                                    return (float?)reader.GetFloat(i + 1);
                                else
                                    return null;
                            }).ToArray();

                            // A new array is built for every row, so the caller may keep earlier
                            // rows' arrays.
                            yield return new KeyValuePair<string, float?[]>(key, values);
                        }
                    }
                }
            }
        }
        #endregion

        /// <summary>
        /// Used when no options are supplied. OnConfiguring then builds the SQLite connection from
        /// the named connection string.
        /// </summary>
        public IFsHistSeriesContext()
        {
        }

        /// <summary>
        /// Takes options built by the caller. If they already select a provider, OnConfiguring
        /// leaves them untouched.
        /// </summary>
        public IFsHistSeriesContext(DbContextOptions<IFsHistSeriesContext> options)
            : base(options)
        {
        }

        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            try
            {
                // IsConfigured is true once the supplied options name a database provider.
                // Configuration is therefore read only on the parameterless path.
                if (!optionsBuilder.IsConfigured)
                {
                    var connectionString = AppConfig.ConnectionStrings["IFsHistSeries"].ConnectionString;
                    // Inserts ../ after every Source= in the string, so Data Source=hist.db
                    // becomes Data Source=../hist.db. The database file is then resolved one
                    // directory above where the unmodified relative path would point.
                    connectionString = connectionString.Replace("Source=", "Source=../");
                    optionsBuilder.UseSqlite(connectionString);
                }
            }
            catch (Exception ex)
            {
                // The error is logged and rethrown with a bare throw, which keeps the original
                // exception and stack trace for the caller.
                _logger.Error(ex, $"Error during {nameof(OnConfiguring)} of {nameof(IFsHistSeriesContext)}");
                throw;
            }
        }

        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            try
            {
                // Only the base model building runs and this override adds no mapping of its own.
                // The error handling mirrors OnConfiguring: log, then rethrow unchanged.
                base.OnModelCreating(modelBuilder);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, $"Error during {nameof(OnModelCreating)} of {nameof(IFsHistSeriesContext)}");
                throw;
            }

        }
    }
}
