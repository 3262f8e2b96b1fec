/*
 * Creates two base-case tables of identical shape, each holding a string time, a string region and
 * an integer cohort, keyed on all three together.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Migrations;

namespace IFs.Data.Migrations.Basecase
{
    [DbContext(typeof(BasecaseContext))]
    [Migration("20181219173746_InitialMigration")]
    public partial class InitialMigration : Migration
    {
        /// <summary>
        /// Runs when the migration is applied to the database of the context named in the attribute
        /// above.
        /// </summary>
        protected override void Up(MigrationBuilder mb)
        {
            // The composite key rejects a second row with the same time, region and cohort.
            mb.CreateTable("EdnYears25BaseCase", table => new
                { TimeId = table.Column<string>(), RegionId = table.Column<string>(), CohortId = table.Column<int>() },
                constraints: table => { table.PrimaryKey("PK_EdnYears25BaseCase", x => new { x.TimeId, x.RegionId, x.CohortId }); });

            // Same columns and key as the previous table; only the names differ.
            mb.CreateTable("EdnYears15BaseCase", table => new
                { TimeId = table.Column<string>(), RegionId = table.Column<string>(), CohortId = table.Column<int>() },
                constraints: table => { table.PrimaryKey("PK_EdnYears15BaseCase", x => new { x.TimeId, x.RegionId, x.CohortId }); });
        }
    }
}
