/*
 * Maps the variable definition table and the aggregation rules of an SQLite database through
 * Entity Framework Core. VariableBind rows are exposed through All as IVariable, and each
 * VariableBind derives its list of dimensions from its three dimension columns. The connection
 * comes from the IFsVar connection string, with its Source path moved up one directory, unless
 * options were supplied.
 */
namespace IFs.Data
{
    using System;

    using System.Collections.Generic;

    using System.ComponentModel.DataAnnotations;

    using System.ComponentModel.DataAnnotations.Schema;

    using Microsoft.EntityFrameworkCore;

    using NLog;
    using NLog.Config;

    internal class IFsVarContext : DbContext
    {
        /// <summary>
        /// The Context needs this parameterless constructor
        /// </summary>
        public IFsVarContext() { }
        public IFsVarContext(DbContextOptions<IFsVarContext> options)
            : base(options) { }

        protected virtual DbSet<VariableBind> IFsVar { get; set; }

        internal virtual DbSet<AggRules> AggRules { get; set; }

        /// <summary>
        /// Returns the DbSet itself, so each enumeration sends a new query. Callers see only
        /// IVariable and cannot add or remove rows through it.
        /// </summary>
        public System.Collections.Generic.IEnumerable<IVariable> All { get => IFsVar; }

        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            try
            {
                if (!optionsBuilder.IsConfigured)
                {
                    string connStr = AppConfig.ConnectionStrings["IFsVar"].ConnectionString;
                    connStr = connStr.Replace(@"Source=", @"Source=../");
                    optionsBuilder.UseSqlite(connStr);
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Error during OnConfiguring of IFsVarContext");
                throw;
            }
        }

        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            try
            {
                // No keys are configured here. They come from the Key attributes on AggRules and
                // VariableBind.
                base.OnModelCreating(modelBuilder);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Error during OnModelCreating of IFsVarContext");
                throw;
            }
        }

        private static Logger _logger = LogManager.GetCurrentClassLogger();
    }


    #region EnCase partial class of IFsVarContext

    /// <summary>
    /// Aggregate rules.
    /// </summary>
    [Table("AggRules")]
    internal class AggRules
    {
        /// <summary>
        /// AggName is the primary key, and its value is supplied by the caller rather than
        /// generated by the database.
        /// </summary>
        [Key, DatabaseGeneratedAttribute(DatabaseGeneratedOption.None)]
        [Column("AggName")]
        public string AggName { get; set; }

        [Column("ForecastVar")]
        public string ForecastVar { get; set; }

        [Column("Dim2")]
        public string Dim2 { get; set; }

        [Column("Dim3")]
        public string Dim3 { get; set; }

        [Column("HisEmpVar")]
        public string HisEmpVar { get; set; }
    }

    /// <summary>
    /// Variable definitions.
    /// </summary>
    [Table("IFSVAR")]
    internal class VariableBind : IVariable
    {
        [Key, DatabaseGeneratedAttribute(DatabaseGeneratedOption.None)]
        [Column("NAME")]
        public string Name { get; set; }

        /// <summary>
        /// The column name contains a space, and this attribute maps it to the DisplayName
        /// property.
        /// </summary>
        [Column("DISPLAY NAME")]
        public string DisplayName { get; set; }

        [Column("TYPE")]
        public int Type { get; set; }

        [Column("DIMENSION1")]
        public int Dimension1 { get; set; }

        [Column("DIMENSION2")]
        public int Dimension2 { get; set; }

        [Column("DIMENSION3")]
        public int Dimension3 { get; set; }

        /// <summary>
        /// Min and Max are nullable, so a NULL in the table reads as no bound rather than as zero.
        /// </summary>
        [Column("MINIMUM")]
        public double? Min { get; set; }

        [Column("MAXIMUM")]
        public double? Max { get; set; }

        [Column("CommonTarget")]
        public bool? CommonTarget { get; set; }

        [Column("Currency")]
        public string Currency { get; set; }

        [Column("Aggregation")]
        public string Aggregation { get; set; }

        /// <summary>
        /// The base dimension followed by every dimension that is set.
        /// </summary>
        public IReadOnlyList<int> Dimensions
        {
            get
            {
                // Index 0 is always first, so the list has at least one element even when no
                // dimension is set.
                var dimensions = new List<int> { 0 };

                // Only positive values are added, and a skipped column leaves no gap. For example,
                // Dimension1=3, Dimension2=0 and Dimension3=5 give [0, 3, 5], and a negative value
                // is skipped like zero.
                if (Dimension1 > 0)
                {
                    dimensions.Add(Dimension1);
                }

                if (Dimension2 > 0)
                {
                    dimensions.Add(Dimension2);
                }

                if (Dimension3 > 0)
                {
                    dimensions.Add(Dimension3);
                }

                // A new list is built on every read.
                return dimensions;
            }
        }
    }

    #endregion    
}
