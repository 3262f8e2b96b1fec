/*
 * Defines an Entity Framework Core migration that creates one table, mor_det_base_case, for the
 * BasecaseContext model. The DbContext attribute binds it to that context, and the Migration
 * attribute gives the identifier EF Core uses to order migrations and record them as applied. The
 * table has three integer key columns and forty double value columns. The class is partial, so
 * other members may be declared in further parts.
 */
using Microsoft.EntityFrameworkCore.Migrations;

namespace IFs.Data.Migrations.Basecase
{
    using Microsoft.EntityFrameworkCore;
    using Microsoft.EntityFrameworkCore.Infrastructure;

    [DbContext(typeof(BasecaseContext))]
    [Migration("20181219173746_InitialMigration")]
    public partial class InitialMigration : Migration
    {
        /// <summary>
        /// EF Core calls Up when this migration is applied to a database. It issues a single CREATE
        /// TABLE for the provider in use, so the table must not already exist or the step fails.
        /// </summary>
        protected override void Up(MigrationBuilder migrationBuilder)
        {
            // Every column is declared nullable: false. Each row therefore needs a value for
            // TimeId, RegionId and CohortId, and for all forty doubles V000 through V039. The
            // database rejects a NULL in any of them.
            migrationBuilder.CreateTable(
                name: "mor_det_base_case",
                columns: table => new
                {
                    TimeId = table.Column<int>(nullable: false),
                    RegionId = table.Column<int>(nullable: false),
                    CohortId = table.Column<int>(nullable: false),
                    V000 = table.Column<double>(nullable: false),
                    V001 = table.Column<double>(nullable: false),
                    V002 = table.Column<double>(nullable: false),
                    V003 = table.Column<double>(nullable: false),
                    V004 = table.Column<double>(nullable: false),
                    V005 = table.Column<double>(nullable: false),
                    V006 = table.Column<double>(nullable: false),
                    V007 = table.Column<double>(nullable: false),
                    V008 = table.Column<double>(nullable: false),
                    V009 = table.Column<double>(nullable: false),
                    V010 = table.Column<double>(nullable: false),
                    V011 = table.Column<double>(nullable: false),
                    V012 = table.Column<double>(nullable: false),
                    V013 = table.Column<double>(nullable: false),
                    V014 = table.Column<double>(nullable: false),
                    V015 = table.Column<double>(nullable: false),
                    V016 = table.Column<double>(nullable: false),
                    V017 = table.Column<double>(nullable: false),
                    V018 = table.Column<double>(nullable: false),
                    V019 = table.Column<double>(nullable: false),
                    V020 = table.Column<double>(nullable: false),
                    V021 = table.Column<double>(nullable: false),
                    V022 = table.Column<double>(nullable: false),
                    V023 = table.Column<double>(nullable: false),
                    V024 = table.Column<double>(nullable: false),
                    V025 = table.Column<double>(nullable: false),
                    V026 = table.Column<double>(nullable: false),
                    V027 = table.Column<double>(nullable: false),
                    V028 = table.Column<double>(nullable: false),
                    V029 = table.Column<double>(nullable: false),
                    V030 = table.Column<double>(nullable: false),
                    V031 = table.Column<double>(nullable: false),
                    V032 = table.Column<double>(nullable: false),
                    V033 = table.Column<double>(nullable: false),
                    V034 = table.Column<double>(nullable: false),
                    V035 = table.Column<double>(nullable: false),
                    V036 = table.Column<double>(nullable: false),
                    V037 = table.Column<double>(nullable: false),
                    V038 = table.Column<double>(nullable: false),
                    V039 = table.Column<double>(nullable: false)
                },
                constraints: table =>
                {
                    // The primary key is composite, over TimeId, RegionId and CohortId in that
                    // order. It allows only one row per combination, so inserting a second row
                    // with, for example, TimeId 1, RegionId 2 and CohortId 3 fails. The listed
                    // order sets the column order of the key's index.
                    table.PrimaryKey("PK_mor_det_base_case", x => new
                    {
                        x.TimeId,
                        x.RegionId,
                        x.CohortId
                    });
                });
        }
    }
}
