/*
 * Entity Framework Core context that reads regression records from a SQLite database, configured
 * by injected options or, as a fallback, by the "AnalFunc" connection string from the assembly's
 * config file. Rows map to PartialRegression and are exposed read-only as IRegression.
 * Configuration and model errors are logged, then rethrown.
 */
using Microsoft.EntityFrameworkCore;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    internal class AnalFuncContext : DbContext
    {
        public AnalFuncContext()
        {
        }

        public AnalFuncContext(DbContextOptions<AnalFuncContext> options)
            : base(options)
        { }

        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            try
            {
                // Skipped when options came through the options constructor, so injected settings
                // take precedence.
                if (!optionsBuilder.IsConfigured)
                {
                    var conn = AppConfig.ConnectionStrings["AnalFunc"].ConnectionString;
                    // Every "Source=" gets "../" after it, so "Data Source=funcs.db" becomes "Data
                    // Source=../funcs.db", one directory above the working directory.
                    conn = conn.Replace("Source=", "Source=../");

                    optionsBuilder.UseSqlite(conn);
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Error during OnConfiguring of AnalFuncContext");
                throw;
            }
        }

        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            try
            {
                // A name may repeat across inputs; only the name and input pair must be unique.
                modelBuilder.Entity<PartialRegression>().HasKey(v => new { v.Name, v.InputName });

                base.OnModelCreating(modelBuilder);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Error during OnModelCreating of AnalFuncContext");
                throw;
            }
        }

        /// <summary>
        /// Enumerating this runs a query against the table.
        /// </summary>
        public IEnumerable<IRegression> All { get => RegressionData; }

        protected virtual DbSet<PartialRegression> RegressionData { get; set; }

        private static NLog.Logger _logger = NLog.LogManager.GetCurrentClassLogger();
    }
}
