/*
 * Gives Entity Framework Core access to an SQLite database of regional smoking rate estimates,
 * keyed by region, year and sex, and can point it at another database file. The working file name
 * given to the constructor is kept and read only in OnConfiguring, where it replaces the default
 * file name in the connection string. Clear empties a table with raw SQL, and Flush saves tracked
 * changes.
 */
namespace IFs.Data
{

    using System;

    using System.ComponentModel.DataAnnotations.Schema;

    using Microsoft.EntityFrameworkCore;

    using NLog;
    using NLog.Config;

    internal class IFsSmokingContext : DbContext
    {
        string _sWorkingFileName;


        /// <summary>
        /// Only this constructor sets the file name. The other two leave it null, so the connection
        /// string is used unchanged.
        /// </summary>
        public IFsSmokingContext(string WorkingFileName)
        {
            _sWorkingFileName = WorkingFileName;
        }
        /// <summary>
        /// The Context needs this parameterless constructor
        /// </summary>
        public IFsSmokingContext( )
        {
        }

        public IFsSmokingContext(DbContextOptions<IFsSmokingContext> options)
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
                    string connStr = AppConfig.ConnectionStrings["IFsSmoking"].ConnectionString;
                    connStr = connStr.Replace(@"Source=", @"Source=../");
                    if (_sWorkingFileName != null && _sWorkingFileName != "") {
                        // Replaces the literal "IFsSmoking.db". For example, "Data
                        // Source=IFsSmoking.db" with "run1.db" becomes "Data Source=../run1.db". A
                        // connection string without that literal is left as it is.
                        connStr = connStr.Replace("IFsSmoking.db", _sWorkingFileName);
                        }
                    optionsBuilder.UseSqlite(connStr);
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Error during OnConfiguring of IFsSmokingContext");
                throw;
            }
        }

        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            try
            {
                // The composite key allows one row per region, year and sex combination.
                modelBuilder.Entity<SmokingRateEstimatesReg>().HasKey(r => new { r.RegionId, r.Year, r.Sex });

                base.OnModelCreating(modelBuilder);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Error during OnModelCreating of IFsSmokingContext");
                throw;
            }
        }

        public void Clear(Type modelType)
        {
            // FindEntityType returns null for a type that is not in this model, which makes this
            // line throw.
            var tableName = this.Model.FindEntityType(modelType).GetTableName();
            var connection = this.Database.GetDbConnection();

            // The connection is opened if it is closed but is not closed here.
            if (connection.State == System.Data.ConnectionState.Closed)
            {
                connection.Open();
            }

            using (var command = connection.CreateCommand())
            {
                // The raw DELETE bypasses the change tracker, so entities already tracked stay
                // tracked and are not marked deleted.
                command.CommandText = $"DELETE FROM [{tableName}]";
                command.ExecuteNonQuery();
            }
        }


        public void Flush()
        {
            this.SaveChanges(true);
        }

        internal virtual DbSet<SmokingRateEstimatesReg> SmokingRateEstimatesReg { get; set; }

        private static Logger _logger = LogManager.GetCurrentClassLogger();
    }
}
