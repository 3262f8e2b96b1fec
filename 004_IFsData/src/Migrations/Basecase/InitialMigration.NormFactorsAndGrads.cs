/*
 * Defines Entity Framework Core migration steps that create two keyed numeric tables: a double
 * value per region and cohort, and a graduate count per time, region and cohort. Up creates both
 * tables, and Down drops them plus two further tables. EF Core's migration runner calls Up when
 * applying the migration and Down when reverting it.
 */
using Microsoft.EntityFrameworkCore.Migrations;

namespace IFs.Data.Migrations.Basecase
{
    public partial class InitialMigration : Migration
    {
        protected override void Up(MigrationBuilder migrationBuilder)
        {
            // The composite primary key allows only one Val per (RegionId, CohortId) pair, so
            // inserting a second row for the same region and cohort fails.
            migrationBuilder.CreateTable(
                name: "mor_det_norm_factors",
                columns: table => new
                {
                    RegionId = table.Column<short>(nullable: false),
                    CohortId = table.Column<int>(nullable: false),
                    Val = table.Column<double>(nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_mor_det_norm_factors", x => new { x.RegionId, x.CohortId });
                });

            // There is one NumGrad per (TimeId, RegionId, CohortId) triple. For example, rows (1,
            // 3, 5) and (2, 3, 5) can coexist, but a second (1, 3, 5) row is rejected.
            migrationBuilder.CreateTable(
                name: "EdnGradsBaseCase",
                columns: table => new
                {
                    TimeId = table.Column<short>(nullable: false),
                    RegionId = table.Column<short>(nullable: false),
                    CohortId = table.Column<short>(nullable: false),
                    NumGrad = table.Column<double>(nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_EdnGradsBaseCase", x => new { x.TimeId, x.RegionId, x.CohortId });
                });
        }

        /// <summary>
        /// Drops these two tables and the two EdnYears tables that the EdnYears part of this
        /// migration creates, with all their rows; no table references another, so the drop order
        /// has no effect.
        /// </summary>
        protected override void Down(MigrationBuilder migrationBuilder)
        {
            migrationBuilder.DropTable(
                name: "mor_det_norm_factors");

            migrationBuilder.DropTable(
                name: "EdnGradsBaseCase");

            migrationBuilder.DropTable(
                name: "EdnYears25BaseCase");

            migrationBuilder.DropTable(
                name: "EdnYears15BaseCase");
        }
    }
}
