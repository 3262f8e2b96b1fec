/*
 * xUnit tests for the data layer. They check that the storage database migrates from scratch, and
 * that contexts built by ContextService.ForRebuild in historic and future modes expose the
 * expected variables, dimensions and series. They also check that a storage opened over such a
 * context shows the same metadata and round-trips variable blobs, including null ones. Finally,
 * they check basecase bulk inserts and deletes and a full migration rollback. The tests share
 * on-disk databases, so each one rebuilds or reopens its context itself rather than relying on
 * another test's state.
 */
namespace IFs.Test;
using System.IO;
using System.Linq;
using IFs.Data;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Migrations;
using Xunit;

/// <summary>
/// xUnit runs tests in the same named collection one after another, not in parallel, which matters
/// here because they all touch the same database files.
/// </summary>
[CollectionAttribute("IFs.Test.Data")]
public class OutputTestSuite
{
    [Fact]
    public void TestStorage_migration()
    {
        // Ensure migration
        using var storageContext = new StorageContext();
        // Deleting first makes Migrate apply every migration to an empty database. An existing
        // database that is already up to date would turn Migrate into a no-op.
        storageContext.Database.EnsureDeleted();
        storageContext.Database.Migrate();
    }

    /// <summary>
    /// Shared assertions for any IContext, so a storage opened over a context can be held to the
    /// same counts as the context itself.
    /// </summary>
    private void testDefaultcontext(IContext context, short firstYear, short lastYear)
    {
        Assert.Equal(firstYear, context.FirstYear);
        Assert.Equal(lastYear, context.LastYear);
        Assert.Equal(1489, context.VariableNames.Count);
        Assert.Equal(1489, context.Variables.Count());
        var population = context.GetVariable("POP");
        Assert.Equal("Population", population.DisplayName);
        Assert.Equal(new[] { 0, 1 }, population.Dimensions);
        var enrollment = context.GetVariable("EDBASENRG");
        Assert.Equal("Gross Basic Education Enrollment Rate", enrollment.DisplayName);
        Assert.Equal(new[] { 0, 1, 23 }, enrollment.Dimensions);

        Assert.Equal(new[] { 0, 1, 23 }, enrollment.Dimensions);

        Assert.Equal(53, context.DimensionIds.Count);
        Assert.Equal(53, context.Dimensions.Count());
        // Dimension 0 has one bucket per year, inclusive: 1960 to 2015 gives 56, and 2015 to 2100
        // gives 86.
        Assert.Equal(lastYear - firstYear + 1, context.GetDimension(0).Buckets.Count);
        Assert.Equal(189, context.GetDimension(1).Buckets.Count);
        Assert.Equal(6, context.GetDimension(2).Buckets.Count);
    }

    [Theory]
    [InlineData(ContextMode.Historic, 1960, 2015)]
    [InlineData(ContextMode.Future, 2015, 2100)]
    public void TestContextService_aggregator(ContextMode mode, short firstYear, short lastYear)
    {
        using IContextService contextService = new ContextService();
        using var context = contextService.ForRebuild(mode);
        // The same policy is used both to pick the SUM aggregator and to read the slices below, so
        // the two stay consistent.
        CoalescePolicy policy = context.HistoricMode ? CoalescePolicy.Earliest : CoalescePolicy.MostRecent;
        // Setup some custom aggregators
        context.DefaultAggregator = ContextService.SUM[policy];
        context.PutAggregator("hivpeakyr", typeof(HIVPeakAggregator));
        context.PutAggregator("hivpeakr", typeof(HIVPeakAggregator));
        var pops = context.GetSlice("POP", context.FirstYear, policy);
        var gdps = context.GetSlice("GDP", context.FirstYear, policy);
        var pops1 = context.GetHistSeries("POP");
        Assert.Equal(189, pops1.Count);
        var first1 = pops1.First();
        // Each series key has two parts.
        Assert.Equal(2, first1.Key.Length);
        var eduenrid = context.GetHistSeries("EDBASENRG", "Male");
        Assert.Equal(189, eduenrid.Count);
        var lifexpm = context.GetHistSeries("LIFEXP", "Male");
        Assert.Equal(189, lifexpm.Count);
        var lifexpt = context.GetHistSeries("LIFEXP", "Total");
        // LIFEXP is expected to have 189 entries for "Male" but none for "Total".
        Assert.Equal(0, lifexpt.Count);

        var peakYear = context.GetHistSeries("hivpeakyr");
        var peakValue = context.GetHistSeries("hivpeakr");

        testDefaultcontext(context, firstYear, lastYear);
    }

    [Theory]
    [InlineData(ContextMode.Historic, 1960, 2015)]
    [InlineData(ContextMode.Future, 2015, 2100)]
    public void TestStorageService_as_context(ContextMode mode, short firstYear, short lastYear)
    {
        using IContextService contextService = new ContextService();
        using IStorageService storageService = new StorageService(contextService);
        using var context = contextService.ForRebuild(mode);
        using var storage = storageService.Open(true, context);
        // The storage is checked with the same assertions as a plain context, so it must report
        // identical years, variables and dimensions.
        testDefaultcontext(storage, firstYear, lastYear);
    }

    [Theory]
    [InlineData("POP")]
    [InlineData("EDBASENRG")]
    public void TestStorageService_variable_non_null(string variableName)
    {
        using IContextService contextService = new ContextService();
        using IStorageService storageService = new StorageService(contextService);
        using var context = contextService.ForRebuild(ContextMode.Future);
        using var storage = storageService.Open(true, context);
        // Writing
        using (var memory = new MemoryStream())
        {
            var writer = new BinaryWriter(memory);
            writer.Write("Hello World!");
            memory.Position = 0;
            storage.PutVariableData(variableName, memory.ToArray());
        }
        storage.Flush();
        // Reading
        using (var variableStream = storage.GetVariableStream(variableName))
        {
            // The stream is rewound so that reading starts at the length prefix.
            variableStream.Position = 0;
            BinaryReader reader = new(variableStream);
            Assert.Equal("Hello World!", reader.ReadString());
        }
    }

    [Theory]
    [InlineData("POP")]
    [InlineData("EDBASENRG")]
    public void TestStorageService_variable_null(string variableName)
    {
        using IContextService contextService = new ContextService();
        using IStorageService storageService = new StorageService(contextService);
        using var context = contextService.ForRebuild(ContextMode.Future);
        using var storage = storageService.Open(true, context);
        // Writing
        storage.PutVariableData(variableName, null);
        storage.Flush();
        // Reading
        using (var variableStream = storage.GetVariableStream(variableName))
        {
            Assert.Null(variableStream);
        }
    }

    [Fact]
    public void TestBasecaseService()
    {
        using IContextService contextService = new ContextService();
        using var context = contextService.ForRebuild(ContextMode.Future);
        // The test passes if opening the basecase does not throw.
        using var basecase = BasecaseContext.Open(true, context, "");
    }

    [Fact]
    public void TestBasecaseService_bulk_writers()
    {
        using IContextService contextService = new ContextService();
        using var context = contextService.ForRebuild(ContextMode.Future);
        using (var basecase = (BasecaseContext)BasecaseContext.Open(true, context, ""))
        {
            // Regions 1 and 2, cohorts 0 and 1, of one year; Dispose commits the open transaction.
            basecase.BulkInsertPop(new double[2, 3, 3], 1, 2, 2015);
            basecase.BulkInsertPop(new double[2, 3, 3], 1, 2, 2016);
            // This removes only the 2016 rows and leaves the 2015 insert in place.
            basecase.BulkDeletePop(2016, 2016, false);
        }
        using var reopened = new BasecaseContext("");
        // The reopened context sees only what was committed: the 2015 insert, with 2 regions times
        // 2 cohorts giving 4 rows.
        Assert.Equal(4, reopened.PopBasecase.Count());
    }

    [Fact]
    public void TestBasecase_initial_migration_rollback()
    {
        using var basecase = new BasecaseContext("rollback.db");
        basecase.Database.EnsureDeleted();
        var migrator = basecase.GetService<IMigrator>();
        migrator.Migrate("20181219173746_InitialMigration");
        // Migrating to "0" reverts every applied migration, including the initial one applied just
        // before.
        migrator.Migrate("0");
        // Lists user tables while skipping EF's own "__EF" tables. ESCAPE makes the underscores
        // literal instead of wildcards. After a full rollback no other table should remain.
        Assert.Empty(basecase.Database.SqlQueryRaw<string>(
            "SELECT name AS Value FROM sqlite_master WHERE type = 'table' AND name NOT LIKE '\\_\\_EF%' ESCAPE '\\'").ToList());
    }
}
