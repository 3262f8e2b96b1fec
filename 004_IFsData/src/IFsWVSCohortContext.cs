/*
 * Reads per-country tables from an SQLite database through Entity Framework Core, with one DbSet
 * per table. Each entity class here maps a table of the same name with three columns: a text
 * Country primary key, an integer FIPS_CODE and a nullable Total. The context only sets up the
 * connection from the IFsWVSCohort connection string, with its Source path moved up one directory,
 * and adds no model rules of its own. Keys and column names therefore come from the attributes on
 * the entity classes.
 */
using Microsoft.EntityFrameworkCore;
using NLog;
using NLog.Config;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data

{
    using System.ComponentModel.DataAnnotations.Schema;

    using Microsoft.EntityFrameworkCore;

    using NLog;
    using NLog.Config;

    /// <summary>
    /// Created bare, the context connects through OnConfiguring. Created with options, it uses
    /// those options and skips that step.
    /// </summary>
    internal class IFsWVSCohortContext : DbContext

    {
        /// <summary>
        /// The Context needs this parameterless constructor
        /// </summary>
        public IFsWVSCohortContext()
        {
        }

        public IFsWVSCohortContext(DbContextOptions<IFsWVSCohortContext> options)
            : base(options)
        {
        }
        /// <summary>
        /// Unable to configure at runtime due to SQLite only allowing to configure prior EF instatiation.
        /// </summary>
        /// <param name="optionsBuilder"></param>
        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            try
            {
                if (!optionsBuilder.IsConfigured)
                {
                    string connStr = AppConfig.ConnectionStrings["IFsWVSCohort"].ConnectionString;
                    // For example, "Data Source=cohort.db" becomes "Data Source=../cohort.db".
                    // Every occurrence of "Source=" in the string gets the prefix.
                    connStr = connStr.Replace(@"Source=", @"Source=../");
                    optionsBuilder.UseSqlite(connStr);
                }
            }
            catch (Exception ex)
            {
                // The error is logged and then rethrown with its original stack trace, so a bad
                // connection string still fails the caller.
                _logger.Error(ex, "Error during OnConfiguring of IFsWVSCohortContext");
                throw;
            }
        }

        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            try
            {
                // Only the base call runs, so the model is built from conventions and data
                // annotations alone.
                base.OnModelCreating(modelBuilder);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Error during OnModelCreating of IFsWVSCohortContext");
                throw;
            }
        }

        /// <summary>
        /// Each DbSet names its entity type, and the Table attribute on that type fixes the table
        /// name, so renaming a property here does not change which table is read.
        /// </summary>
        internal virtual DbSet<HappyPercentW3> HappyPercentW3 { get; set; }

        internal virtual DbSet<TrustPeoplePercentW3> TrustPeoplePercentW3 { get; set; }

        internal virtual DbSet<RespectAuthPercentW3> RespectAuthPercentW3 { get; set; }

        internal virtual DbSet<SignedPetitPercentW3> SignedPetitPercentW3 { get; set; }

        internal virtual DbSet<GodImprtPercentW3> GodImprtPercentW3 { get; set; }

        internal virtual DbSet<HomoJustifPercentLatest> HomoJustifPercentLatest { get; set; }

        internal virtual DbSet<AbortJustifPercentW3> AbortJustifPercentW3 { get; set; }

        internal virtual DbSet<NationProudPercentW3> NationProudPercentW3 { get; set; }

        internal virtual DbSet<PMMinMatPercentW3> PMMinMatPercentW3 { get; set; }

        internal virtual DbSet<AutonPercentW3> AutonPercentW3 { get; set; }

        internal virtual DbSet<SurvSelfExpLoadsLatestW3> SurvSelfExpLoadsLatestW3 { get; set; }

        internal virtual DbSet<SurvSelfExpW4> SurvSelfExpW4 { get; set; }

        internal virtual DbSet<SurvSelfExpW3> SurvSelfExpW3 { get; set; }

        internal virtual DbSet<TradSecRatW5> TradSecRatW5 { get; set; }

        internal virtual DbSet<TradSecRatW4> TradSecRatW4 { get; set; }

        internal virtual DbSet<TradSecRatW3> TradSecRatW3 { get; set; }

        internal virtual DbSet<TradSecRatLoadsLatestW3> TradSecRatLoadsLatestW3 { get; set; }

        /// <summary>
        /// A single static logger is shared by all instances of this context.
        /// </summary>
        private static Logger _logger = LogManager.GetCurrentClassLogger();
    }

    #region Entity classes of IFsWVSCohortContext

    [Table("HappyPercentW3")]
    internal class HappyPercentW3
    {
        /// <summary>
        /// Country alone is the key, so each table holds at most one row per country.
        /// DatabaseGeneratedOption.None means the value must be set by the caller on insert.
        /// </summary>
        [Key, DatabaseGeneratedAttribute(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        /// <summary>
        /// FIPS_CODE is a non-nullable int, so a NULL in this column makes reading the row fail
        /// instead of giving 0.
        /// </summary>
        [Column("FIPS_CODE")]
        public int FIPS_CODE { get; set; }

        /// <summary>
        /// Total is a nullable float, so a missing value reads as null and must be handled before
        /// any arithmetic.
        /// </summary>
        [Column("Total")]
        public float? Total { get; set; }
    }

    /// <summary>
    /// Has the same three-column shape as HappyPercentW3 but reads its own table.
    /// </summary>
    [Table("TrustPeoplePercentW3")]
    internal class TrustPeoplePercentW3
    {
        [Key, DatabaseGeneratedAttribute(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        [Column("FIPS_CODE")]
        public int FIPS_CODE { get; set; }

        [Column("Total")]
        public float? Total { get; set; }
    }

    /// <summary>
    /// The Table attribute names the stored table, and the columns match HappyPercentW3.
    /// </summary>
    [Table("RespectAuthPercentW3")]
    internal class RespectAuthPercentW3
    {
        [Key, DatabaseGeneratedAttribute(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        [Column("FIPS_CODE")]
        public int FIPS_CODE { get; set; }

        [Column("Total")]
        public float? Total { get; set; }
    }

    /// <summary>
    /// The percentage that signed a petition so far. 
    /// </summary>
    [Table("SignedPetitPercentW3")]
    internal class SignedPetitPercentW3
    {
        /// <summary>
        /// Country is again the sole key, so only one petition row per country can be tracked at a
        /// time.
        /// </summary>
        [Key, DatabaseGeneratedAttribute(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        [Column("FIPS_CODE")]
        public int FIPS_CODE { get; set; }

        [Column("Total")]
        public float? Total { get; set; }
    }

    /// <summary>
    /// Reads its own table with the same Country, FIPS_CODE and Total columns.
    /// </summary>
    [Table("GodImprtPercentW3")]
    internal class GodImprtPercentW3
    {
        [Key, DatabaseGeneratedAttribute(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        [Column("FIPS_CODE")]
        public int FIPS_CODE { get; set; }

        [Column("Total")]
        public float? Total { get; set; }
    }

    /// <summary>
    /// The table name ends in Latest instead of W3, and the Table attribute gives that stored name
    /// as written.
    /// </summary>
    [Table("HomoJustifPercentLatest")]
    internal class HomoJustifPercentLatest
    {
        [Key, DatabaseGeneratedAttribute(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        [Column("FIPS_CODE")]
        public int FIPS_CODE { get; set; }

        [Column("Total")]
        public float? Total { get; set; }
    }

    /// <summary>
    /// Has the same column layout and key rules as the classes above.
    /// </summary>
    [Table("AbortJustifPercentW3")]
    internal class AbortJustifPercentW3
    {
        [Key, DatabaseGeneratedAttribute(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        [Column("FIPS_CODE")]
        public int FIPS_CODE { get; set; }

        [Column("Total")]
        public float? Total { get; set; }
    }

    /// <summary>
    /// Total stays nullable here as well, so rows without a value still load.
    /// </summary>
    [Table("NationProudPercentW3")]
    internal class NationProudPercentW3
    {
        [Key, DatabaseGeneratedAttribute(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        [Column("FIPS_CODE")]
        public int FIPS_CODE { get; set; }

        [Column("Total")]
        public float? Total { get; set; }
    }

    /// <summary>
    /// Reads its own table using the same Country key, FIPS_CODE and nullable Total mapping.
    /// </summary>
    [Table("PMMinMatPercentW3")]
    internal class PMMinMatPercentW3
    {
        [Key, DatabaseGeneratedAttribute(DatabaseGeneratedOption.None)]
        [Column("Country")]
        public string Country { get; set; }

        [Column("FIPS_CODE")]
        public int FIPS_CODE { get; set; }

        [Column("Total")]
        public float? Total { get; set; }
    }


    #endregion    
}
