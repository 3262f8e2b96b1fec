/*
 * Configures an Entity Framework Core context over a SQLite database that holds SAMValues and the
 * AX table, and adds a raw bulk loader for AX. The connection string comes from the application's
 * "SAM" entry and can be retargeted to a working file given to the constructor; options passed to
 * the other constructor bypass both. BulkInsertAX skips change tracking and writes a
 * four-dimensional float array straight into AX through one prepared command inside a single
 * transaction.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using static NLog.LogManager;
using NLog;
using Microsoft.Data.Sqlite;
using Microsoft.EntityFrameworkCore;


#nullable disable

namespace IFs.Data;

class SAMContext : DbContext
{
    static Logger _logger = GetCurrentClassLogger();
    /// <summary>
    /// Only the string constructor sets this field, and a null or empty value keeps the configured
    /// file name.
    /// </summary>
    string _sWorkingFileName;

    public SAMContext(string WorkingFileName)
    {
        _sWorkingFileName = WorkingFileName;
    }

    public SAMContext() { }

    public SAMContext(DbContextOptions<SAMContext> options) : base(options) { }

    protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
    {
        try
        {
            if (!optionsBuilder.IsConfigured)
            {
                var connectionString = AppConfig.ConnectionStrings["SAM"].ConnectionString;
                //Temporary adjustment for flat architecture of IFs 8.17
                connectionString = connectionString.Replace("Source=", "Source=../");
                // This runs after the ../ prefix is added. "Data Source=SAMWorking.db" first
                // becomes "Data Source=../SAMWorking.db" and then, with "Run2.db" as the working
                // name, "Data Source=../Run2.db". A string that does not contain SAMWorking.db is
                // left unchanged.
                if (_sWorkingFileName != null && _sWorkingFileName != "")
                {
                    connectionString = connectionString.Replace("SAMWorking.db", _sWorkingFileName);
                }
                optionsBuilder.UseSqlite(connectionString);
            }
        }
        catch (Exception ex)
        {
            _logger.Error(ex, "Error during OnConfiguring of SAMContext");
            throw;
        }
    }

    protected override void OnModelCreating(ModelBuilder modelBuilder)
    {
        try
        {
            // Each AX row is identified by year, region, row and column together, which matches
            // the four indexes that BulkInsertAX writes.
            modelBuilder.Entity<AX>()
                .HasKey(r => new { r.Year, r.Region, r.Row, r.Column });
            
            base.OnModelCreating(modelBuilder);
        }
        catch (Exception ex)
        {
            _logger.Error(ex, "Error during OnModelCreating of SAMContext");
            throw;
        }
    }

    SqliteConnection conn => Database.GetDbConnection() as SqliteConnection;

    //for use by IFs 9 that fills AX with regional A matrices.
    public void BulkInsertAX(float[,,,] bulk, int NR, int NSec, int FirstYear, int RunYears)
    {
        // If an exception escapes before Commit, disposing the transaction discards the rows
        // already inserted.
        using (var tran = conn.BeginTransaction())
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO [AX] (
                        [Year],
                        [Region],
                        [row],
                        [column],
                        [Value]
                    ) VALUES (
                        $Year,
                        $Region,
                        $row,
                        $column,
                        $Value
                    );";

                // The values are later set by position, so the order of these calls must match
                // indexes 0 to 4.
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Region", SqliteType.Integer);
                cmd.AddParameter("row", SqliteType.Integer);
                cmd.AddParameter("column", SqliteType.Integer);
                cmd.AddParameter("Value", SqliteType.Real);

                // The command is prepared once and reused for every row, and only the parameter
                // values change between executions.
                cmd.Prepare();
                for (int iYear = 1; iYear <= RunYears; iYear++)
                {
                    for (int iReg = 1; iReg <= NR; iReg++)
                    {
                        for (int iSec = 1; iSec <= NSec; iSec++)
                        {
                            for (int iSec1 = 1; iSec1 <= NSec; iSec1++)
                            {
                                // Converts the 1-based loop year to a calendar year: FirstYear
                                // 2015 with iYear 3 stores 2017.
                                cmd.Parameters[0].Value = iYear + FirstYear - 1;
                                cmd.Parameters[1].Value = iReg;
                                cmd.Parameters[2].Value = iSec;
                                cmd.Parameters[3].Value = iSec1;
                                cmd.Parameters[4].Value = bulk[iYear, iReg, iSec, iSec1];
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }

                // commit the transaction as the very last action
                tran.Commit();
            }
        }
    }

    internal virtual DbSet<AX> AX { get; set; }
    internal virtual DbSet<SAMValues> SAMValues { get; set; }

}

/// <summary>
/// Unlike the other entities, its value columns are non-nullable floats, so a NULL cell cannot be
/// read into them.
/// </summary>
[Table("SAMValues")]
public class SAMValues
{
    [Key]
    [DatabaseGenerated(DatabaseGeneratedOption.None)]
    [Column("Categories")]
    public string Categories { get; set; }
    [Column("Sectors")]
    public float Sectors { get; set; }
    [Column("Household")]
    public float Household { get; set; }
    [Column("Firms")]
    public float Firms { get; set; }
    [Column("Capital")]
    public float Capital { get; set; }
    [Column("Government")]
    public float Government { get; set; }
    [Column("ROW")]
    public float ROW { get; set; }
    [Column("Environment")]
    public float Environment { get; set; }
    [Column("Total")]
    public float Total { get; set; }
}
