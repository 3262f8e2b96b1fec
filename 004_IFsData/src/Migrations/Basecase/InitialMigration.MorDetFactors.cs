/*
 * Creates the mor_det_factors table as part of the base-case initial migration's Up step.
 */
using Microsoft.EntityFrameworkCore.Migrations;

namespace IFs.Data.Migrations.Basecase
{
    public partial class InitialMigration : Migration
    {
        protected override void Up(MigrationBuilder migrationBuilder)
        {
            #region BaseCase

            // Every column is non-nullable, so each row must supply a region, cohort, year and all
            // three double-valued factors.
            migrationBuilder.CreateTable(
                name: "mor_det_factors",
                columns: table => new
                {
                    RegionId = table.Column<int>(nullable: false),
                    CohortId = table.Column<int>(nullable: false),
                    Year = table.Column<int>(nullable: false),
                    BirthMor = table.Column<double>(nullable: false),
                    DeathMor = table.Column<double>(nullable: false),
                    ImmigrationFraction = table.Column<double>(nullable: false)
                },
                constraints: table =>
                {
                    // The composite key covers only RegionId and CohortId, so each region and
                    // cohort pair can hold just one row whatever its Year.
                    table.PrimaryKey("PK_mor_det_factors", x => new {x.RegionId, x.CohortId});
                });

            #endregion


        }
    }
}
