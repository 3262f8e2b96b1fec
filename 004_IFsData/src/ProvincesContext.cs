/*
 * Configures an Entity Framework Core context over a SQLite database of provinces and exposes the
 * AllProvinces and Regionalization tables. The connection string comes from the application's
 * "Provinces" entry unless options were passed to the constructor. Configuration and model errors
 * are logged and then rethrown.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using static NLog.LogManager;
using NLog;
using Microsoft.EntityFrameworkCore;

#nullable disable

namespace IFs.Data;

class ProvincesContext : DbContext
{
    static Logger _logger = GetCurrentClassLogger();
    public ProvincesContext() { }

    public ProvincesContext(DbContextOptions<ProvincesContext> options) : base(options) { }

    protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
    {
        try
        {
            if (!optionsBuilder.IsConfigured)
            {
                // Every "Source=" in the string gains a ../ prefix, so "Data Source=Provinces.db"
                // becomes "Data Source=../Provinces.db", and the file is resolved one directory
                // above the working directory.
                var connectionString = AppConfig.ConnectionStrings["Provinces"].ConnectionString;
                //Temporary adjustment for flat architecture of IFs 8.17
                connectionString = connectionString.Replace("Source=", "Source=../");
                optionsBuilder.UseSqlite(connectionString);
            }
        }
        catch (Exception ex)
        {
            _logger.Error(ex, "Error during OnConfiguring of ProvincesContext");
            throw;
        }
    }

    protected override void OnModelCreating(ModelBuilder modelBuilder)
    {
        try
        {
            // Regionalization has no single key column, so each row is identified by its Region,
            // Country and Province together, and two tracked rows cannot share that triple.
            modelBuilder.Entity<Regionalization>()
                .HasKey(r => new { r.Region, r.Country, r.Province });

            base.OnModelCreating(modelBuilder);
        }
        catch (Exception ex)
        {
            _logger.Error(ex, "Error during OnModelCreating of ProvincesContext");
            throw;
        }
    }

    internal virtual DbSet<AllProvinces> AllProvinces { get; set; }
    internal virtual DbSet<Regionalization> Regionalization { get; set; }
}

[Table("AllProvinces")]
class AllProvinces
{
    [Key]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    [Column("Country")]
    public string Country { get; set; }
    [Column("FIPS_CODE")]
    public int FIPS_CODE { get; set; }
    /// <summary>
    /// The AllProvinces column maps to AllProvs because in C# a member cannot share the name of its
    /// enclosing class.
    /// </summary>
    [Column("AllProvinces")]
    public bool AllProvs { get; set; }
    [Column("HistSeries")]
    public string HistSeries { get; set; }
    [Column("LocationX")]
    public int LocationX { get; set; }
    [Column("LocationY")]
    public int LocationY { get; set; }
}
