/*
 * Creates three tables that share one schema, each holding a single decimal value per time step,
 * region and cohort. EF Core runs Up when this migration is applied. The tables have no foreign
 * keys, so their creation order does not matter.
 */
using Microsoft.EntityFrameworkCore.Migrations;

namespace IFs.Data.Migrations.Basecase
{
    public partial class InitialMigration : Migration
    {
        protected override void Up(MigrationBuilder migrationBuilder)
        {
            // decimal(20,8) keeps 20 digits, 8 of them after the point, which leaves 12 before it.
            // The ushort ids map to INTEGER columns but stay within 0..65535 on the C# side.
            migrationBuilder.CreateTable(
                name: "pop_base_case",
                columns: table => new
                {
                    TimeId = table.Column<int>(type: "INTEGER", nullable: false),
                    RegionId = table.Column<ushort>(type: "INTEGER", nullable: false),
                    CohortId = table.Column<ushort>(type: "INTEGER", nullable: false),
                    Value = table.Column<decimal>(type: "decimal(20,8)", nullable: false),
                },
                constraints: table =>
                {
                    // The composite key allows one value per TimeId, RegionId and CohortId triple,
                    // so inserting a duplicate triple fails.
                    table.PrimaryKey("PK_pop_base_case", x => new { x.TimeId, x.RegionId, x.CohortId });
                });

            // This table has the same layout and key as pop_base_case, so its rows match that
            // table's rows key for key.
            migrationBuilder.CreateTable(
                name: "fer_base_case",
                columns: table => new
                {
                    TimeId = table.Column<int>(type: "INTEGER", nullable: false),
                    RegionId = table.Column<ushort>(type: "INTEGER", nullable: false),
                    CohortId = table.Column<ushort>(type: "INTEGER", nullable: false),
                    Value = table.Column<decimal>(type: "decimal(20,8)", nullable: false),
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_fer_base_case", x => new { x.TimeId, x.RegionId, x.CohortId });
                });

            migrationBuilder.CreateTable(
                name: "mor_base_case",
                columns: table => new
                {
                    TimeId = table.Column<int>(type: "INTEGER", nullable: false),
                    RegionId = table.Column<ushort>(type: "INTEGER", nullable: false),
                    CohortId = table.Column<ushort>(type: "INTEGER", nullable: false),
                    Value = table.Column<decimal>(type: "decimal(20,8)", nullable: false),
                },
                constraints: table =>
                {
                    // The same triple key applies here.
                    table.PrimaryKey("PK_mor_base_case", x => new { x.TimeId, x.RegionId, x.CohortId });
                });
        }
    }
}
