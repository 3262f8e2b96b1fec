/*
 * Writes dense actor-by-partner matrices for one year into three SQLite tables using raw
 * parameterized INSERTs, and declares the Entity Framework sets for the context's many dyadic
 * tables. Each bulk method opens a transaction on the shared connection field conn. It then
 * prepares one four-parameter command and runs it once for each kept cell, so the rows from one
 * call commit together, or none do if an exception escapes before Commit. The matrices are read
 * with 1-based indices up to NR, and each kept cell becomes one row whose Year is the given
 * TimeId. Distance and migration-volume cells are kept when non-null, and affinity cells only when
 * positive.
 */
using Microsoft.EntityFrameworkCore;
using System.Collections.Concurrent;
using IFs;
using Microsoft.Data.Sqlite;
using NLog;
using System.Linq.Expressions;
using Microsoft.Extensions.DependencyInjection;

namespace IFs.Data;

internal partial class IFsForDyadicContext : DbContext 
{
    private static NLog.Logger _logger = LogManager.GetCurrentClassLogger();
    /// <summary>
    /// Stores each non-null cell of bulk as one DYADMIGVOLTARGETPCTPOP row, with Year = TimeId,
    /// Actor = row index and Partner = column index. For NR = 2 it visits [1,1], [1,2], [2,1] and
    /// [2,2]; if only [1,2] holds 0.5, the single row (TimeId, 1, 2, 0.5) is written.
    /// </summary>
    public void BulkInsertDYADMIGVOLTARGETPCTPOP(float?[,] bulk, int TimeId, int NR)
    {
        // The using declaration disposes the transaction at method exit; with
        // Microsoft.Data.Sqlite, disposing without Commit rolls back, so a failing ExecuteNonQuery
        // or an out-of-range index leaves none of this call's rows.
        using var t = conn.BeginTransaction();

        using (var cmd = conn.CreateCommand())
        {
            cmd.CommandText = @"INSERT INTO [DYADMIGVOLTARGETPCTPOP] (
                        [Year],
                        [Actor],
                        [Partner],
                        [Val]
                    ) VALUES (
                        $Year,
                        $Actor,
                        $Partner,
                        $Val
                    );";

            // Parameters[0] to Parameters[3] below rely on these four being added in exactly this
            // order: Year, Actor, Partner, Val.
            cmd.AddParameter("Year", SqliteType.Integer);
            cmd.AddParameter("Actor", SqliteType.Integer);
            cmd.AddParameter("Partner", SqliteType.Integer);
            cmd.AddParameter("Val", SqliteType.Real);
            // Prepared once so the same statement is reused for every cell instead of being parsed
            // again for each row.
            cmd.Prepare();

            // Indices run from 1 to NR inclusive, so bulk must be at least (NR+1) by (NR+1), and
            // row 0 and column 0 are never read. NR = 0 writes nothing and commits an empty
            // transaction.
            for (int i = 1; i <= NR; i++)
            {
                for (int j = 1; j <= NR; j++)
                {
                    if (bulk[i, j] != null) //only insert if there is a value
                    {
                        cmd.Parameters[0].Value = TimeId;
                        cmd.Parameters[1].Value = i; //Actors
                        cmd.Parameters[2].Value = j; //Partners
                        cmd.Parameters[3].Value = bulk[i, j];
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            // Reached only after every cell has been written, so callers see either all rows of
            // this year or none.
            t.Commit();
        }
    }
    /// <summary>
    /// Same procedure as the method above, aimed at the Distance table; a null cell is skipped, but
    /// a stored 0 is still inserted as a row.
    /// </summary>
    public void BulkInsertDistance(float?[,] bulk, int TimeId, int NR)
    {
        using var t = conn.BeginTransaction();

        using (var cmd = conn.CreateCommand())
        {
            cmd.CommandText = @"INSERT INTO [Distance] (
                        [Year],
                        [Actor],
                        [Partner],
                        [Val]
                    ) VALUES (
                        $Year,
                        $Actor,
                        $Partner,
                        $Val
                    );";

            cmd.AddParameter("Year", SqliteType.Integer);
            cmd.AddParameter("Actor", SqliteType.Integer);
            cmd.AddParameter("Partner", SqliteType.Integer);
            cmd.AddParameter("Val", SqliteType.Real);
            cmd.Prepare();

            for (int i = 1; i <= NR; i++)
            {
                for (int j = 1; j <= NR; j++)
                {
                    if (bulk[i, j] != null) //only insert if there is a value
                    {
                        cmd.Parameters[0].Value = TimeId;
                        cmd.Parameters[1].Value = i; //Actors
                        cmd.Parameters[2].Value = j; //Partners
                        cmd.Parameters[3].Value = bulk[i, j];
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            t.Commit();
        }
    }
    /// <summary>
    /// Same procedure for DYADPOLITYAFFINITY, but bulk is non-nullable and the filter is bulk[i, j]
    /// &gt; 0. Zeros, negatives and NaN (any comparison with NaN is false) are all skipped: a cell
    /// of 0 or -0.3 writes nothing, while 0.3 writes one row.
    /// </summary>
    public void BulkInsertPOLITYAFFINITY(float[,] bulk, int TimeId, int NR)
    {
        using var t = conn.BeginTransaction();

        using (var cmd = conn.CreateCommand())
        {
            cmd.CommandText = @"INSERT INTO [DYADPOLITYAFFINITY] (
                        [Year],
                        [Actor],
                        [Partner],
                        [Val]
                    ) VALUES (
                        $Year,
                        $Actor,
                        $Partner,
                        $Val
                    );";

            cmd.AddParameter("Year", SqliteType.Integer);
            cmd.AddParameter("Actor", SqliteType.Integer);
            cmd.AddParameter("Partner", SqliteType.Integer);
            cmd.AddParameter("Val", SqliteType.Real);
            cmd.Prepare();

            for (int i = 1; i <= NR; i++)
            {
                for (int j = 1; j <= NR; j++)
                {
                    if (bulk[i, j] > 0) //only insert if there is a value
                    {
                        cmd.Parameters[0].Value = TimeId;
                        cmd.Parameters[1].Value = i; //Actors
                        cmd.Parameters[2].Value = j; //Partners
                        cmd.Parameters[3].Value = bulk[i, j];
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            t.Commit();
        }
    }
}

partial class IFsForDyadicContext
{
    /// <summary>
    /// Entity sets for the X-prefixed dyad tables, one per suffix; the same twelve suffixes repeat
    /// in the same order in the M-prefixed group below.
    /// </summary>
    internal virtual DbSet<XDYAD> XDYAD { get; set; }
    internal virtual DbSet<XDYADAGR> XDYADAGR { get; set; }
    internal virtual DbSet<XDYADENE> XDYADENE { get; set; }
    internal virtual DbSet<XDYADICT> XDYADICT { get; set; }
    internal virtual DbSet<XDYADMAN> XDYADMAN { get; set; }
    internal virtual DbSet<XDYADMAT> XDYADMAT { get; set; }
    internal virtual DbSet<XDYADSER> XDYADSER { get; set; }
    internal virtual DbSet<XDYADMIL> XDYADMIL { get; set; }
    internal virtual DbSet<XDYADFDI> XDYADFDI { get; set; }
    internal virtual DbSet<XDYADAID> XDYADAID { get; set; }
    internal virtual DbSet<XDYADMIGRANT> XDYADMIGRANT { get; set; }
    internal virtual DbSet<XDYADLOR> XDYADLOR { get; set; }
}

partial class IFsForDyadicContext
{
    internal virtual DbSet<DYADMIGRANTFORCED> DYADMIGRANTFORCED { get; set; }
}

partial class IFsForDyadicContext
{
    internal virtual DbSet<DYADMIGRANTFORCEDRETURN> DYADMIGRANTFORCEDRETURN { get; set; }
}

partial class IFsForDyadicContext
{
    internal virtual DbSet<DYADPOPFOREIGNFORCED> DYADPOPFOREIGNFORCED { get; set; }
}

partial class IFsForDyadicContext
{
    internal virtual DbSet<DYADMIGFORCEDTARGETPCTPOP> DYADMIGFORCEDTARGETPCTPOP { get; set; }
}

partial class IFsForDyadicContext
{
    /// <summary>
    /// Set named like the table that BulkInsertDYADMIGVOLTARGETPCTPOP fills by raw SQL; those
    /// inserts bypass this context's change tracker, so entities already tracked here do not
    /// reflect them.
    /// </summary>
    internal virtual DbSet<DYADMIGVOLTARGETPCTPOP> DYADMIGVOLTARGETPCTPOP { get; set; }
}

partial class IFsForDyadicContext
{
    internal virtual DbSet<MDYAD> MDYAD { get; set; }
    internal virtual DbSet<MDYADAGR> MDYADAGR { get; set; }
    internal virtual DbSet<MDYADENE> MDYADENE { get; set; }
    internal virtual DbSet<MDYADICT> MDYADICT { get; set; }
    internal virtual DbSet<MDYADMAN> MDYADMAN { get; set; }
    internal virtual DbSet<MDYADMAT> MDYADMAT { get; set; }
    internal virtual DbSet<MDYADSER> MDYADSER { get; set; }
    internal virtual DbSet<MDYADMIL> MDYADMIL { get; set; }
    internal virtual DbSet<MDYADFDI> MDYADFDI { get; set; }
    internal virtual DbSet<MDYADAID> MDYADAID { get; set; }
    internal virtual DbSet<MDYADMIGRANT> MDYADMIGRANT { get; set; }
    internal virtual DbSet<MDYADLOR> MDYADLOR { get; set; }
}

partial class IFsForDyadicContext
{
    /// <summary>
    /// Named like the table that BulkInsertDistance writes directly through conn rather than
    /// through this set.
    /// </summary>
    internal virtual DbSet<Distance> Distance { get; set; }
}

partial class IFsForDyadicContext
{
    internal virtual DbSet<DYADALLIANCE> DYADALLIANCE { get; set; }
    internal virtual DbSet<DYADIGO> DYADIGO { get; set; }
    internal virtual DbSet<DYADTREATY> DYADTREATY { get; set; }
    internal virtual DbSet<DYADBANDWIDTH> DYADBANDWIDTH { get; set; }
    internal virtual DbSet<DYADDEPENDENCE> DYADDEPENDENCE { get; set; }
    internal virtual DbSet<DYADINFLUENCE> DYADINFLUENCE { get; set; }
    internal virtual DbSet<DYADPOPFOREIGN> DYADPOPFOREIGN { get; set; }
    internal virtual DbSet<DYADMILMSTOCK> DYADMILMSTOCK { get; set; }
}

partial class IFsForDyadicContext
{
    /// <summary>
    /// Tariff-rate, tariff-revenue and trade-complement sets, each repeated across the same six
    /// suffixes AGR, ENE, ICT, MAN, MAT and SER.
    /// </summary>
    internal virtual DbSet<DYADTARIFFRATEAGR> DYADTARIFFRATEAGR { get; set; }
    internal virtual DbSet<DYADTARIFFRATEENE> DYADTARIFFRATEENE { get; set; }
    internal virtual DbSet<DYADTARIFFRATEICT> DYADTARIFFRATEICT { get; set; }
    internal virtual DbSet<DYADTARIFFRATEMAN> DYADTARIFFRATEMAN { get; set; }
    internal virtual DbSet<DYADTARIFFRATEMAT> DYADTARIFFRATEMAT { get; set; }
    internal virtual DbSet<DYADTARIFFRATESER> DYADTARIFFRATESER { get; set; }
    internal virtual DbSet<DYADTARIFFREVAGR> DYADTARIFFREVAGR { get; set; }
    internal virtual DbSet<DYADTARIFFREVENE> DYADTARIFFREVENE { get; set; }
    internal virtual DbSet<DYADTARIFFREVICT> DYADTARIFFREVICT { get; set; }
    internal virtual DbSet<DYADTARIFFREVMAN> DYADTARIFFREVMAN { get; set; }
    internal virtual DbSet<DYADTARIFFREVMAT> DYADTARIFFREVMAT { get; set; }
    internal virtual DbSet<DYADTARIFFREVSER> DYADTARIFFREVSER { get; set; }
    internal virtual DbSet<DYADTRADECOMPLEMENTAGR> DYADTRADECOMPLEMENTAGR { get; set; }
    internal virtual DbSet<DYADTRADECOMPLEMENTENE> DYADTRADECOMPLEMENTENE { get; set; }
    internal virtual DbSet<DYADTRADECOMPLEMENTICT> DYADTRADECOMPLEMENTICT { get; set; }
    internal virtual DbSet<DYADTRADECOMPLEMENTMAN> DYADTRADECOMPLEMENTMAN { get; set; }
    internal virtual DbSet<DYADTRADECOMPLEMENTMAT> DYADTRADECOMPLEMENTMAT { get; set; }
    internal virtual DbSet<DYADTRADECOMPLEMENTSER> DYADTRADECOMPLEMENTSER { get; set; }
}

partial class IFsForDyadicContext
{
    internal virtual DbSet<DYADTRADEAGREEMENTINDEX> DYADTRADEAGREEMENTINDEX { get; set; }
}

partial class IFsForDyadicContext
{
    internal virtual DbSet<DYADMIGRANTVOL> DYADMIGRANTVOL { get; set; }
    internal virtual DbSet<DYADPOPFOREIGNVOL> DYADPOPFOREIGNVOL { get; set; }
}

partial class IFsForDyadicContext
{
    internal virtual DbSet<ParametersDefault> ParametersDefault { get; set; }
    internal virtual DbSet<ParametersDetail> ParametersDetail { get; set; }
}

partial class IFsForDyadicContext
{
    internal virtual DbSet<DYADINF_AID_PCTGDP> DYADINF_AID_PCTGDP { get; set; }
    internal virtual DbSet<DYADINF_AID_PCTTOTALAID> DYADINF_AID_PCTTOTALAID { get; set; }
    internal virtual DbSet<DYADINF_ARMS_PCTGDSMIL> DYADINF_ARMS_PCTGDSMIL { get; set; }
    internal virtual DbSet<DYADINF_ARMS_PCTMONADICARMS> DYADINF_ARMS_PCTMONADICARMS { get; set; }
    internal virtual DbSet<DYADINF_ARMSBANDWIDTH> DYADINF_ARMSBANDWIDTH { get; set; }
    internal virtual DbSet<DYADINF_LOR_AVG> DYADINF_LOR_AVG { get; set; }
    internal virtual DbSet<DYADINF_TOTALTRADE_PCTGDP> DYADINF_TOTALTRADE_PCTGDP { get; set; }
    internal virtual DbSet<DYADINF_TOTALTRADE_PCTMONADICTRADE> DYADINF_TOTALTRADE_PCTMONADICTRADE { get; set; }
    internal virtual DbSet<DYADINF_TRADEBANDWIDTH> DYADINF_TRADEBANDWIDTH { get; set; }
}
