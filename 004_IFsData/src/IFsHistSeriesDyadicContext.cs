/*
 * Reads dyadic historical series from a SQLite database through EF Core. Each series is a table
 * keyed by an Actor/Partner pair, with digit-only column names treated as years. OnConfiguring
 * supplies a connection string when no options were passed in, and OnModelCreating registers every
 * series entity with that composite key. GetYearsDyad turns a series' digit-only field names into
 * years. SliceSeries and DiceSeries look up the table name from the model, run raw SQL on the
 * context's own connection, and stream rows lazily keyed as "Actor;Partner". An unknown series or
 * field is reported with Debug.WriteLine and gives an empty result or null values.
 */
using NLog;
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Diagnostics;
using System.Data;
using System.Linq;
using Microsoft.EntityFrameworkCore;

namespace IFs.Data;

/// <summary>
/// Its model holds one entity type per series table. Reads go through GetYearsDyad, SliceSeries and
/// DiceSeries, which build SQL text rather than LINQ queries over the DbSets.
/// </summary>
internal class IFsHistSeriesDyadicContext : DbContext
{
    /// <summary>
    /// Static, so every instance shares it; only the two configuration overrides use it, logging an
    /// exception before rethrowing it.
    /// </summary>
    private static Logger _logger = NLog.LogManager.GetCurrentClassLogger();

    /// <summary>
    /// Passes no options, so OnConfiguring finds IsConfigured false and builds the connection from
    /// AppConfig.
    /// </summary>
    public IFsHistSeriesDyadicContext()
    {
    }

    /// <summary>
    /// When these options already set up a provider, OnConfiguring sees IsConfigured and leaves
    /// them as they are.
    /// </summary>
    public IFsHistSeriesDyadicContext(DbContextOptions<IFsHistSeriesDyadicContext> options)
        : base(options)
    {
    }

    /// <summary>
    ///     Get the years of a series
    /// </summary>
    /// <param name="seriesName"></param>
    /// <returns></returns>
    public IEnumerable<short> GetYearsDyad(string seriesName)
    {
        var entityType = this.GetModelType(seriesName);
        // A null type means the name matched no series; the caller gets an empty sequence, and the
        // message appears only in debug builds because Debug.WriteLine is compiled out otherwise.
        if (entityType == null)
        {
            Debug.WriteLine("Entity '" + seriesName + "' does not exist.");
            return Enumerable.Empty<short>();
        }

        // find the fields
        var fields = this.FindFields(entityType);

        // filter these fields
        var yearFields = fields
            .Where(col => col.All(char.IsDigit))
            .Select(col => short.Parse(col));

        // The query is deferred, so fields are filtered and parsed only when the caller
        // enumerates. A field "1990" becomes 1990, while "Actor" and "Partner" fail the all-digits
        // test and are dropped. A digit-only name above 32767 makes short.Parse throw
        // OverflowException at that point.
        return yearFields;
    }

    /// <summary>
    ///     Get a series from the dataset
    /// </summary>
    /// <param name="seriesName"></param>
    /// <param name="fieldName"></param>
    /// <returns></returns>
    public IEnumerable<KeyValuePair<string, float?>> SliceSeries(string seriesName, string fieldName)
    {
        // As an iterator, none of this body runs, not even the model lookup, until the caller
        // first enumerates; the command and reader then stay open until enumeration ends or the
        // enumerator is disposed.
        var modelType = this.GetModelType(seriesName);
        if (modelType == null)
        {
            Debug.WriteLine("Entity '" + seriesName + "' does not exist.");
            yield break;
        }

        // Uses the context's own connection, opening it only when it is closed; this method never
        // closes it, so later calls find it already open.
        var conn = Database.GetDbConnection();
        if (conn.State == ConnectionState.Closed) conn.Open();

        using (var cmd = conn.CreateCommand())
        {
            // get the model
            // get the table name
            var tableName = Model.FindEntityType(modelType).GetTableName();

            // Both the field list and the table name come from the model, and fieldName is placed
            // into the SQL only after it is found among those fields. When it is absent, the other
            // branch still yields every row's key with a null value, so callers get the same keys
            // whether or not that year exists.
            var fields = this.FindFields(modelType);
            // figure out the projection
            if (fields.Contains(fieldName))
            {
                // create the command
                cmd.CommandText = $"SELECT [Actor] AS [Actor], [Partner] AS [Partner], [{fieldName}] AS [Value] FROM [{tableName}]";

                // execute command, create a reader
                using var reader = cmd.ExecuteReader();

                // enumerate the rows
                while (reader.Read())
                {
                    // get the actor, partner, and measured value
                    var key = reader.GetString(0).Trim() + ";" + reader.GetString(1).Trim();
                    // A DB NULL becomes a null entry instead of reaching GetFloat, which cannot
                    // read it. For example, Actor " A " and Partner "B" with a NULL value yield
                    // ("A;B", null), since both parts are trimmed before joining.
                    float? value = null;
                    if (!reader.IsDBNull(2))
                        value = reader.GetFloat(2);

                    // return here
                    yield return new KeyValuePair<string, float?>(key, value);
                }
            }
            else
            {
                // the field does not exist
                Debug.WriteLine($"Field '{tableName}.{fieldName}' does not exist.");

                // create the command
                cmd.CommandText = $"SELECT [Actor] AS [Actor], [Partner] AS [Partner], NULL AS [Value] FROM [{tableName}]";

                // execute command, create a reader
                using var reader = cmd.ExecuteReader();

                // enumerate the rows
                while (reader.Read())
                {
                    // get the actor, partner, and measured value
                    var key = reader.GetString(0).Trim() + ";" + reader.GetString(1).Trim();

                    // return here
                    yield return new KeyValuePair<string, float?>(key, null);
                }
            }
        }

        yield break;
    }

    /// <summary>
    /// Works like SliceSeries but reads several fields in a single query. Each row yields its
    /// "Actor;Partner" key with an array whose positions follow fieldNames. This is also an
    /// iterator, so nothing runs until enumeration.
    /// </summary>
    public IEnumerable<KeyValuePair<string, float?[]>> DiceSeries(string seriesName, params string[] fieldNames)
    {
        var modelType = this.GetModelType(seriesName);
        if (modelType == null)
        {
            Debug.WriteLine("Entity '" + seriesName + "' does not exist.");
            yield break;
        }

        // This is the same shared connection as SliceSeries, opened here only if closed and left
        // open afterwards.
        var conn = Database.GetDbConnection();
        if (conn.State == ConnectionState.Closed) conn.Open();

        using (var cmd = conn.CreateCommand())
        {
            // get the model
            // get the table name
            var tableName = Model.FindEntityType(modelType).GetTableName();

            // get the fields
            var fieldList = this.FindFields(modelType);
            // figure out the projection
            var projection = string.Join(", ", fieldNames
                .Select(f =>
                {
                    // Known fields are selected under their own names, and unknown ones become a
                    // NULL column, so the array keeps its length and order. For example, {"2000",
                    // "1850"} with only 2000 present gives "[2000] AS [2000], NULL AS [1850]", and
                    // each row yields {value, null}.
                    if (fieldList.Contains(f))
                        return $"[{f}] AS [{f}]";
                    else
                    {
                        Debug.WriteLine($"Field '{tableName}.{f}' does not exist.");
                        // Doubling "]" keeps a name that contains a bracket inside the quoted
                        // alias, so the bracket cannot close the identifier early.
                        return "NULL AS [" + f.Replace("]", "]]") + "]";
                    }
                }));

            // create the command
            cmd.CommandText = $"SELECT [Actor] AS [Actor], [Partner] AS [Partner], {projection} FROM [{tableName}]";

            // execute command, create a reader
            using var reader = cmd.ExecuteReader();

            // enumerate the rows
            while (reader.Read())
            {
                // get the actor, partner, and measured value
                var key = reader.GetString(0).Trim() + ";" + reader.GetString(1).Trim();

                // get the values - for all fields
                var values = fieldNames.Select((f, i) =>
                {
                    // Field i sits at column i + 2 because Actor and Partner take columns 0 and 1;
                    // a repeated field name just repeats its column and value. The ToArray call
                    // runs this lazy Select while the reader is still on the current row. Left
                    // lazy, the values would be read after the reader had moved on.
                    if (!reader.IsDBNull(i + 2))
                        return reader.GetFloat(i + 2);
                    return (float?)null;
                }).ToArray();

                // return here
                yield return new KeyValuePair<string, float?[]>(key, values);
            }
        }

        yield break;
    }

    /// <summary>
    /// EF Core calls this when the context first needs its options, and it fills them in only when
    /// the caller supplied none.
    /// </summary>
    protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
    {
        try
        {
            // configure only if no configuration exists
            if (!optionsBuilder.IsConfigured)
            {
                // get the connection string
                var dbConn = AppConfig.ConnectionStrings["IFsHistSeriesDyadic"].ConnectionString;
                // Prefixes the data source path with "../", so "Data Source=hist.db" becomes "Data
                // Source=../hist.db". Every occurrence of "Source=" is rewritten, including one
                // that holds an absolute path.
                dbConn = dbConn.Replace("Source=", "Source=../");

                optionsBuilder.UseSqlite(dbConn);
            }
        }
        catch (Exception e)
        {
            // Plain throw rethrows the same exception with its original stack trace after logging,
            // so a failure reading the connection string or setting up SQLite still reaches the
            // caller.
            _logger.Error(e, "Error during OnConfiguring of IFsHistSeriesDyadicContext");
            throw;
        }
    }

    /// <summary>
    /// Gives each series entity the composite key (Actor, Partner), so a table holds at most one
    /// row per ordered pair: (A, B) and (B, A) are distinct. An entity has to be in this model for
    /// Model.FindEntityType in the query methods to resolve its table name.
    /// </summary>
    protected override void OnModelCreating(ModelBuilder modelBuilder)
    {
        try
        {
            modelBuilder.Entity<SeriesExportsDOTSDyadic>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesExportsAg>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesExportsEn>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesExportsICT>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesExportsMan>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesExportsMat>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesExportsServ>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesDistanceCEPII>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesWtTariffAgri>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesWtTariffEner>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesWtTariffICT>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesWtTariffManu>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesWtTariffMate>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesMilitaryExportsTotal>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesFDISent>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesAIDSent>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesMigrationFlowOut>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesMigrationForcedOut>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesMigrationForcedReturn>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesMigrationForcedStock>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesMigTotal>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesDiploEmbassyOutDyad>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesDiploIGOSharedWeighted>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesDiploTreatySharedWeighted>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesDiploAllianceSharedWeighted_ATOP>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesBandwidth>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesDependence>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesInfluence>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesMIDsEventBinaryMovAvg>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesMIDsEventBinary>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesArmsExportsAtoBStock>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesExportsGoods>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesUNCTADTariffRevAgri>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesUNCTADTariffRevEner>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesUNCTADTariffRevICT>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesUNCTADTariffRevManu>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesUNCTADTariffRevMate>()
                .HasKey(r => new { r.Actor, r.Partner });
            
            modelBuilder.Entity<SeriesTCIAgri>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesTCIEner>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesTCIManu>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesTCIMate>()
                .HasKey(r => new { r.Actor, r.Partner });

            modelBuilder.Entity<SeriesTCIICT>()
                .HasKey(r => new { r.Actor, r.Partner });

            // Adding a series means a [Table]-mapped class, a HasKey call like these and,
            // following this class's pattern, a DbSet below.
            modelBuilder.Entity<SeriesTradeIndex>()
                .HasKey(r => new { r.Actor, r.Partner });


            base.OnModelCreating(modelBuilder);
        }
        catch (Exception e)
        {
            // Same handling as in OnConfiguring: log the error, then rethrow the original
            // exception.
            _logger.Error(e, "Error during OnModelCreating of IFsHistSeriesDyadicContext");
            throw;
        }
    }

    /// <summary>
    /// Protected, so code outside this class and its subclasses cannot query a table through these
    /// sets; outside readers use the query methods, which address tables by name.
    /// </summary>
    protected virtual DbSet<SeriesTradeIndex> SeriesTradeIndex { get; set; }

    protected virtual DbSet<SeriesTCIAgri> SeriesTCIAgri { get; set; }

    protected virtual DbSet<SeriesTCIEner> SeriesTCIEner { get; set; }

    protected virtual DbSet<SeriesTCIManu> SeriesTCIManu { get; set; }

    protected virtual DbSet<SeriesTCIMate> SeriesTCIMate { get; set; }

    protected virtual DbSet<SeriesTCIICT> SeriesTCIICT { get; set; }

    protected virtual DbSet<SeriesExportsDOTSDyadic> SeriesExportsDOTSDyadic { get; set; }

    protected virtual DbSet<SeriesExportsAg> SeriesExportsAg { get; set; }

    protected virtual DbSet<SeriesExportsEn> SeriesExportsEn { get; set; }

    protected virtual DbSet<SeriesExportsICT> SeriesExportsICT { get; set; }

    protected virtual DbSet<SeriesExportsMan> SeriesExportsMan { get; set; }

    protected virtual DbSet<SeriesExportsMat> SeriesExportsMat { get; set; }

    protected virtual DbSet<SeriesExportsServ> SeriesExportsServ { get; set; }

    protected virtual DbSet<SeriesDistanceCEPII> SeriesDistanceCEPII { get; set; }

    protected virtual DbSet<SeriesWtTariffAgri> SeriesWtTariffAgri { get; set; }

    protected virtual DbSet<SeriesWtTariffEner> SeriesWtTariffEner { get; set; }

    protected virtual DbSet<SeriesWtTariffICT> SeriesWtTariffICT { get; set; }

    protected virtual DbSet<SeriesWtTariffManu> SeriesWtTariffManu { get; set; }

    protected virtual DbSet<SeriesWtTariffMate> SeriesWtTariffMate { get; set; }

    protected virtual DbSet<SeriesMilitaryExportsTotal> SeriesMilitaryExportsTotal { get; set; }

    protected virtual DbSet<SeriesFDISent> SeriesFDISent { get; set; }

    protected virtual DbSet<SeriesAIDSent> SeriesAIDSent { get; set; }

    protected virtual DbSet<SeriesMigrationFlowOut> SeriesMigrationFlowOut { get; set; }

    protected virtual DbSet<SeriesMigrationForcedOut> SeriesMigrationForcedOut { get; set; }

    protected virtual DbSet<SeriesMigrationForcedReturn> SeriesMigrationForcedReturn { get; set; }

    protected virtual DbSet<SeriesMigrationForcedStock> SeriesMigrationForcedStock { get; set; }

    protected virtual DbSet<SeriesMigTotal> SeriesMigTotal { get; set; }

    protected virtual DbSet<SeriesDiploEmbassyOutDyad> SeriesDiploEmbassyOutDyad { get; set; }

    protected virtual DbSet<SeriesDiploIGOSharedWeighted> SeriesDiploIGOSharedWeighted { get; set; }

    protected virtual DbSet<SeriesDiploTreatySharedWeighted> SeriesDiploTreatySharedWeighted { get; set; }

    protected virtual DbSet<SeriesDiploAllianceSharedWeighted_ATOP> SeriesDiploAllianceSharedWeighted_ATOP { get; set; }

    protected virtual DbSet<SeriesBandwidth> SeriesBandwidth { get; set; }

    protected virtual DbSet<SeriesDependence> SeriesDependence { get; set; }

    protected virtual DbSet<SeriesInfluence> SeriesInfluence { get; set; }

    protected virtual DbSet<SeriesMIDsEventBinaryMovAvg> SeriesMIDsEventBinaryMovAvg { get; set; }

    protected virtual DbSet<SeriesMIDsEventBinary> SeriesMIDsEventBinary { get; set; }

    protected virtual DbSet<SeriesArmsExportsAtoBStock> SeriesArmsExportsAtoBStock { get; set; }

    protected virtual DbSet<SeriesExportsGoods> SeriesExportsGoods { get; set; }

    protected virtual DbSet<SeriesUNCTADTariffRevAgri> SeriesUNCTADTariffRevAgri { get; set; }

    protected virtual DbSet<SeriesUNCTADTariffRevEner> SeriesUNCTADTariffRevEner { get; set; }

    protected virtual DbSet<SeriesUNCTADTariffRevICT> SeriesUNCTADTariffRevICT { get; set; }

    protected virtual DbSet<SeriesUNCTADTariffRevManu> SeriesUNCTADTariffRevManu { get; set; }

    protected virtual DbSet<SeriesUNCTADTariffRevMate> SeriesUNCTADTariffRevMate { get; set; }

}
