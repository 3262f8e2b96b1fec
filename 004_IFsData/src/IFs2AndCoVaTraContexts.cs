/*
 * Defines two Entity Framework Core contexts over SQLite databases, plus two attribute-mapped
 * entity classes. IFs2Context exposes many data tables. It sets composite keys for the tables that
 * need them and adds Clear and Flush helpers for bulk rewrites. IFsCoVaTraContext exposes only the
 * Automobiles table. Either context can be built from options that belong to IFsContext, reusing
 * their extensions. Otherwise it reads its own named connection string from AppConfig and points
 * the SQLite data source one directory up. Both configuration overrides log any exception through
 * a static NLog logger and then rethrow it.
 */
using Microsoft.EntityFrameworkCore;
using System;
using System.Linq;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using NLog;


namespace IFs.Data
{
    /// <summary>
    /// Context for the main data tables: the DbSet properties below name the tables and
    /// OnModelCreating supplies the composite keys.
    /// </summary>
    internal class IFs2Context : DbContext
    {
        /// <summary>
        /// One logger shared by every instance, written to only from the catch blocks of the two
        /// overrides before the exception is rethrown.
        /// </summary>
        private static Logger _logger = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// With no options passed, the base context starts unconfigured, so OnConfiguring must
        /// supply the SQLite connection from AppConfig.
        /// </summary>
        public IFs2Context()
        {

        }

        /// <summary>
        /// Copies every extension from the IFsContext options into a dictionary keyed by extension
        /// type and wraps it as options for this context. If those extensions include a database
        /// provider, IsConfigured is already true and OnConfiguring leaves them untouched.
        /// </summary>
        public IFs2Context(DbContextOptions<IFsContext> options)
            : base(new DbContextOptions<IFs2Context>(options.Extensions.ToDictionary(e => e.GetType(), e => e)))
        {
        }


        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            try
            {
                // Only runs when no provider came in through the constructor, so injected options
                // always win over the config file.
                if (!optionsBuilder.IsConfigured)
                {
                    // A failure here, such as a missing "IFs" entry, is caught below, logged and
                    // rethrown, so the context cannot be used without a connection.
                    var conn = AppConfig.ConnectionStrings["IFs"].ConnectionString;
                    // Rewrites every "Source=" in the string, so a relative database path resolves
                    // from the parent directory: "Data Source=IFs.db" becomes "Data
                    // Source=../IFs.db".
                    conn = conn.Replace("Source=", @"Source=../");
                    optionsBuilder.UseSqlite(conn);
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Error during OnConfiguring of IFs2Context");
                throw;
            }
        }

        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            try
            {
                // Scalar tables defintions for io and growth rates data
                modelBuilder.Entity<AnnualGrowthRates>().HasKey(r => new {r.VarName, r.RegName, r.Dim2, r.Dim3});
                // Each of these entities is keyed by the whole listed tuple. Two tracked rows with
                // equal VarName, RegName, Dim2 and Dim3 are treated as the same entity, so each
                // combination must be unique. Entities not listed here take their keys from their
                // own classes.
                modelBuilder.Entity<AnnualGrowthRatesExt>().HasKey(r => new {r.VarName, r.RegName, r.Dim2, r.Dim3});
                modelBuilder.Entity<AnnualGrowthRatesHist>().HasKey(r => new {r.VarName, r.RegName, r.Dim2, r.Dim3});
                modelBuilder.Entity<IOMatricesCalc>().HasKey(r => new {r.Matrix, r.RowSector});
                modelBuilder.Entity<IOMatricesCalcHist>().HasKey(r => new { r.Matrix, r.RowSector });

                // Health and population tables keyed by region plus sex or gender, and where
                // listed by cohort or cause, giving one row per combination.
                modelBuilder.Entity<HealthDetailedDeathsRegs>().HasKey(r => new { r.RegNum, r.sex, r.CauseID });
                modelBuilder.Entity<PopCohortAIDSRegion>().HasKey(r => new { r.RegionId, r.Sex});
                modelBuilder.Entity<HealthDiarrheaReg>().HasKey(r => new { r.RegionId, r.Cohort, r.Gender });
                modelBuilder.Entity<HealthMalariaReg>().HasKey(r => new { r.RegionId, r.Cohort, r.Gender });
                modelBuilder.Entity<HealthMentalHealthReg>().HasKey(r => new { r.RegionId, r.Cohort, r.Gender });
                modelBuilder.Entity<HealthRespInfReg>().HasKey(r => new { r.RegionId, r.Cohort, r.Gender });
                modelBuilder.Entity<HealthRatioYLDYLLRegion>().HasKey(r => new { r.RegionId, r.Code, r.Gender });

                // Called after the key setup, inside the same try block, so any model-building
                // error is logged under this context's name.
                base.OnModelCreating(modelBuilder);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Error during OnModelCreating of IFs2Context");
                throw;
            }
        }

        /// <summary>
        /// Deletes every row of the table mapped to modelType with one raw SQL statement, bypassing
        /// the change tracker. Entities already tracked for that type stay tracked, and nothing is
        /// loaded or validated. A type that is not part of the model gives no entity type, and the
        /// table-name lookup then throws.
        /// </summary>
        public void Clear(Type modelType)
        {
            var tableName = Model.FindEntityType(modelType).GetTableName();

            var cs = Database.GetDbConnection();
            // Opens the connection only if it is closed, so an open connection or running
            // transaction is reused. A connection opened here is left open after the delete.
            if (cs.State == System.Data.ConnectionState.Closed)
            {
                cs.Open();
            }
            using (var command = cs.CreateCommand())
            {
                // Brackets quote the table name and any "]" inside it is doubled, so "a]b" becomes
                // "[a]]b]" and stays one identifier. A null name interpolates as empty, giving
                // "DELETE FROM []".
                command.CommandText =
                    $"DELETE FROM [{tableName?.Replace("]", "]]")}]";

                // The affected-row count is discarded, so emptying an already empty table is not
                // distinguished from success.
                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Persists all pending inserts, updates and deletes. On success the true argument tells EF
        /// to accept the changes, so the tracked entities return to Unchanged and a second Flush
        /// writes nothing.
        /// </summary>
        public void Flush()
        {
            this.SaveChanges(true);
        }

        /// <summary>
        /// Each DbSet gives typed access to one table. Most groups come in pairs, with a Hist
        /// variant holding the historical counterpart of the same data.
        /// </summary>
        internal virtual DbSet<AnnualGrowthRates> AnnualGrowthRates { get; set; }
        internal virtual DbSet<AnnualGrowthRatesExt> AnnualGrowthRatesExt { get; set; }
        internal virtual DbSet<AnnualGrowthRatesHist> AnnualGrowthRatesHist { get; set; }

        internal virtual DbSet<PopAgeCohortRegionMale> PopAgeCohortRegionMale { get; set; }
        internal virtual DbSet<PopAgeSingleRegionMale> PopAgeSingleRegionMale { get; set; }
        internal virtual DbSet<PopAgeCohortRegionMaleHist> PopAgeCohortRegionMaleHist { get; set; }
        internal virtual DbSet<PopAgeCohortRegionFemale> PopAgeCohortRegionFemale { get; set; }
        internal virtual DbSet<PopAgeSingleRegionFemale> PopAgeSingleRegionFemale { get; set; }
        internal virtual DbSet<PopAgeCohortRegionFemaleHist> PopAgeCohortRegionFemaleHist { get; set; }

        internal virtual DbSet<PopFertilityCohortRegionFemale> PopFertilityCohortRegionFemale { get; set; }
        internal virtual DbSet<PopFertilityCohortRegionFemaleHist> PopFertilityCohortRegionFemaleHist { get; set; }
        internal virtual DbSet<PopMortalityCohortRegionMale> PopMortalityCohortRegionMale { get; set; }
        internal virtual DbSet<PopMortalityCohortRegionMaleHist> PopMortalityCohortRegionMaleHist { get; set; }
        internal virtual DbSet<PopMortalityCohortRegionFemale> PopMortalityCohortRegionFemale { get; set; }
        internal virtual DbSet<PopMortalityCohortRegionFemaleHist> PopMortalityCohortRegionFemaleHist { get; set; }

        internal virtual DbSet<HealthYLDComMatPerCohortRegionMale> HealthYLDComMatPerCohortRegionMale { get; set; }
        internal virtual DbSet<HealthYLDComMatPerCohortRegionFemale> HealthYLDComMatPerCohortRegionFemale { get; set; }
        internal virtual DbSet<HealthYLDNonComDisCohortRegionMale> HealthYLDNonComDisCohortRegionMale { get; set; }
        internal virtual DbSet<HealthYLDNonComDisCohortRegionFemale> HealthYLDNonComDisCohortRegionFemale { get; set; }
        internal virtual DbSet<HealthYLDInjuriesCohortRegionMale> HealthYLDInjuriesCohortRegionMale { get; set; }
        internal virtual DbSet<HealthYLDInjuriesCohortRegionFemale> HealthYLDInjuriesCohortRegionFemale { get; set; }

        internal virtual DbSet<EducAttainNoEducMaleRegion> EducAttainNoEducMaleRegion { get; set; }
        internal virtual DbSet<EducAttainNoEducFemaleRegion> EducAttainNoEducFemaleRegion { get; set; }
        internal virtual DbSet<EducAttainNoEducTotalRegion> EducAttainNoEducTotalRegion { get; set; }
        internal virtual DbSet<EducAttainPriIncompleteMaleRegion> EducAttainPriIncompleteMaleRegion { get; set; }
        internal virtual DbSet<EducAttainPriIncompleteFemaleRegion> EducAttainPriIncompleteFemaleRegion { get; set; }
        internal virtual DbSet<EducAttainPriIncompleteTotalRegion> EducAttainPriIncompleteTotalRegion { get; set; }
        internal virtual DbSet<EducAttainPriCompleteMaleRegion> EducAttainPriCompleteMaleRegion { get; set; }
        internal virtual DbSet<EducAttainPriCompleteFemaleRegion> EducAttainPriCompleteFemaleRegion { get; set; }
        internal virtual DbSet<EducAttainPriCompleteTotalRegion> EducAttainPriCompleteTotalRegion { get; set; }
        internal virtual DbSet<EducAttainSecLowerMaleRegion> EducAttainSecLowerMaleRegion { get; set; }
        internal virtual DbSet<EducAttainSecLowerFemaleRegion> EducAttainSecLowerFemaleRegion { get; set; }

        internal virtual DbSet<EducAttainSecLowerTotalRegion> EducAttainSecLowerTotalRegion { get; set; }
        internal virtual DbSet<EducAttainSecUpperMaleRegion> EducAttainSecUpperMaleRegion { get; set; }
        internal virtual DbSet<EducAttainSecUpperFemaleRegion> EducAttainSecUpperFemaleRegion { get; set; }
        internal virtual DbSet<EducAttainSecUpperTotalRegion> EducAttainSecUpperTotalRegion { get; set; }
        internal virtual DbSet<EducAttainTertiaryMaleRegion> EducAttainTertiaryMaleRegion { get; set; }
        internal virtual DbSet<EducAttainTertiaryFemaleRegion> EducAttainTertiaryFemaleRegion { get; set; }
        internal virtual DbSet<EducAttainTertiaryTotalRegion> EducAttainTertiaryTotalRegion { get; set; }

        internal virtual DbSet<SeriesRegGDP2011> SeriesRegGDP2011 { get; set; }

        /// <summary>
        /// Input-output tables, each with a matching Hist set. IOMatricesCalc and
        /// IOMatricesCalcHist use the Matrix and RowSector composite key set above.
        /// </summary>
        internal virtual DbSet<GTAPIOAggregationCountry> GTAPIOAggregationCountry { get; set; }
        internal virtual DbSet<GTAPIOAggregationCountryHist> GTAPIOAggregationCountryHist { get; set; }
        internal virtual DbSet<GTAPValueAddedCountry> GTAPValueAddedCountry { get; set; }
        internal virtual DbSet<GTAPValueAddedCountryHist> GTAPValueAddedCountryHist { get; set; }
        internal virtual DbSet<IFsIOCoefCalcCountry> IFsIOCoefCalcCountry { get; set; }
        internal virtual DbSet<IFsIOCoefCalcCountryHist> IFsIOCoefCalcCountryHist { get; set; }
        internal virtual DbSet<IOMatricesCalc> IOMatricesCalc { get; set; }
        internal virtual DbSet<IOMatricesCalcHist> IOMatricesCalcHist { get; set; }
        internal virtual DbSet<IOLaborCoefs> IOLaborCoefs { get; set; }
        internal virtual DbSet<IOLaborCoefsHist> IOLaborCoefsHist { get; set; }
        internal virtual DbSet<IFsIOCoefCalcCountryEnAdj> IFsIOCoefCalcCountryEnAdj { get; set; }
        internal virtual DbSet<IFsIOCoefCalcCountryEnAdjHist> IFsIOCoefCalcCountryEnAdjHist { get; set; }
        internal virtual DbSet<IFsIOCoefCalcBaseFull> IFsIOCoefCalcBaseFull { get; set; }
        internal virtual DbSet<IFsIOCoefCalcBaseFullHist> IFsIOCoefCalcBaseFullHist { get; set; }

        internal virtual DbSet<RegionWasColonyOf> RegionWasColonyOf { get; set; }

        /// <summary>
        /// These sets hold the health and population entities given composite keys in
        /// OnModelCreating.
        /// </summary>
        internal virtual DbSet<HealthDetailedDeathsRegs> HealthDetailedDeathsRegs { get; set; }
        internal virtual DbSet<PopCohortAIDSRegion> PopCohortAIDSRegion { get; set; }
        internal virtual DbSet<CulturalParameters> CulturalParameters { get; set; }
        internal virtual DbSet<PopCohortGlobal> PopCohortGlobal { get; set; }
        internal virtual DbSet<HealthDiarrheaReg> HealthDiarrheaReg { get; set; }
        internal virtual DbSet<HealthMalariaReg> HealthMalariaReg { get; set; }
        internal virtual DbSet<HealthMentalHealthReg> HealthMentalHealthReg { get; set; }
        internal virtual DbSet<HealthRespInfReg> HealthRespInfReg { get; set; }
        internal virtual DbSet<HealthRatioYLDYLLRegion> HealthRatioYLDYLLRegion { get; set; }
    }

    /// <summary>
    /// Context for a separate SQLite database with the same construction and configuration pattern,
    /// holding only the Automobiles table.
    /// </summary>
    internal class IFsCoVaTraContext : DbContext
    {
        private static Logger _logger = LogManager.GetCurrentClassLogger();

        public IFsCoVaTraContext()
        {
            
        }

        /// <summary>
        /// Reuses the IFsContext option extensions as above. A provider among them makes
        /// OnConfiguring skip the "IFsCoVaTra" connection string.
        /// </summary>
        public IFsCoVaTraContext(DbContextOptions<IFsContext> options)
            : base(new DbContextOptions<IFsCoVaTraContext>(options.Extensions.ToDictionary(e => e.GetType(), e => e)))
        {
        }


        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            try
            {
                if (!optionsBuilder.IsConfigured)
                {
                    var conn = AppConfig.ConnectionStrings["IFsCoVaTra"].ConnectionString;
                    // Same rewrite as the other context: every "Source=" path gains a "../"
                    // prefix.
                    conn = conn.Replace("Source=", @"Source=../");
                    optionsBuilder.UseSqlite(conn);
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Error during OnConfiguring of IFsCoVaTraContext");
                throw;
            }
        }

        /// <summary>
        /// No fluent configuration is needed here, because Automobiles declares its key and columns
        /// through attributes.
        /// </summary>
        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            try
            {
                base.OnModelCreating(modelBuilder);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Error during OnModelCreating of IFsCoVaTraContext");
                throw;
            }
        }

        internal virtual DbSet<Automobiles> Automobiles { get; set; }
    }

    #region Country per Region linking and storage

    /// <summary>
    /// One row per country, keyed by the Country string. Because generation is turned off, callers
    /// must supply the key themselves, and inserting a country twice in one context fails on
    /// tracking.
    /// </summary>
    [System.ComponentModel.DataAnnotations.Schema.Table("Automobiles")]
    internal class Automobiles
    {
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }
        /// <summary>
        /// Not part of the key, so this code places no uniqueness rule on the code value.
        /// </summary>
        [Column("FIPS_CODE")]
        public string FIPS_CODE { get; set; }
        /// <summary>
        /// The totals are stored columns, not derived here from the per-class columns below, so
        /// nothing keeps them consistent with those columns.
        /// </summary>
        [Column("CarsTot")]
        public float? CarsTot { get; set; }
        [Column("TrucksTot")]
        public float? TrucksTot { get; set; }
        [Column("VehiclesTot")]
        public float? VehiclesTot { get; set; }
        /// <summary>
        /// Every measure is a nullable float, so a NULL cell reads as null, not 0, and callers must
        /// handle missing values.
        /// </summary>
        [Column("Mini")]
        public float? Mini { get; set; }
        [Column("Small")]
        public float? Small { get; set; }
        [Column("LowMed")]
        public float? LowMed { get; set; }
        [Column("Interm")]
        public float? Interm { get; set; }
        [Column("UpMed")]
        public float? UpMed { get; set; }
        [Column("Large")]
        public float? Large { get; set; }
        [Column("High")]
        public float? High { get; set; }
        [Column("LFamWag")]
        public float? LFamWag { get; set; }
        [Column("SFamWag")]
        public float? SFamWag { get; set; }
        [Column("SportL")]
        public float? SportL { get; set; }
        [Column("SportH")]
        public float? SportH { get; set; }
        [Column("PCD")]
        public float? PCD { get; set; }

        //Trucks
        [Column("SPickup")]
        public float? SPickup { get; set; }
        [Column("SVan")]
        public float? SVan { get; set; }
        [Column("MPickup")]
        public float? MPickup { get; set; }
        [Column("LPickup")]
        public float? LPickup { get; set; }
        [Column("SUtility")]
        public float? SUtility { get; set; }
        [Column("MUtility")]
        public float? MUtility { get; set; }
        [Column("LUtility")]
        public float? LUtility { get; set; }
        [Column("MVan")]
        public float? MVan { get; set; }
        [Column("LVan")]
        public float? LVan { get; set; }
        [Column("LightComl")]
        public float? LightComl { get; set; }
        [Column("MedHeavy")]
        public float? MedHeavy { get; set; }
    }

    /// <summary>
    /// Maps each country name to a numbered region, with property names differing from the column
    /// names through the Column attributes.
    /// </summary>
    [System.ComponentModel.DataAnnotations.Schema.Table("RegionalizationFull")]
    internal class RegionalizationFull
    {
        /// <summary>
        /// The country name is the primary key and is never generated, so each country appears at
        /// most once and its region is unique.
        /// </summary>
        [Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string CountryName { get; set; }
        [Column("FIPS_CODE")]
        public string FipsCode { get; set; }
        /// <summary>
        /// A non-nullable int, so a NULL in the NewRegion column cannot be materialized and makes
        /// the query fail.
        /// </summary>
        [Column("NewRegion")]
        public int RegionId { get; set; }
    }

    #endregion
}
