/*
 * Creates the mor_det_base_case table for the base-case context when this migration is applied,
 * with one non-nullable column each for time, region and cohort.
 */
using IFs.Data.EFCore.Context;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Metadata;
using Microsoft.EntityFrameworkCore.Migrations;

namespace IFs.Data.Migrations.Basecase
{
    [DbContext(typeof(BasecaseContext))]
    [Migration("20181219173746_InitialMigration")]
    public partial class InitialMigration:Migration
    {
        protected override void Up(MigrationBuilder migrationBuilder)
        {
            migrationBuilder.CreateTable(
                name: "mor_det_base_case",
                columns: table => new
                {
                    TimeId = table.Column<int>(nullable: false),
                    RegionId = table.Column<int>(nullable: false),
                    CohortId = table.Column<int>(nullable: false)
                },
                constraints: table =>
                {
                    // The key spans all three columns, so a row with TimeId 1 and RegionId 2 may
                    // appear once per CohortId, and a second row repeating all three values is
                    // rejected.
                    table.PrimaryKey("PK_mor_det_base_case", x => new {x.TimeId, x.RegionId, x.CohortId});
                });
        }
    }
}
