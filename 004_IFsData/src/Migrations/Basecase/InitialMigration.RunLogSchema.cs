/*
 * Builds the main SQLite schema for BasecaseContext and records the matching Entity Framework
 * model, both inside the InitialMigration partial class that the two attributes bind to that
 * context and migration id. Up first creates the tables that nothing references: the name-keyed
 * user input tables, ConfigurationValue, InputForCalculator, Iterations, NcsLandSuitability, the
 * Id-keyed definition tables and RunLog. It then creates the output tables, each keyed by RunId
 * plus region and year and, for some, an industry, product or population group, with foreign keys
 * back to those earlier tables. Last come indexes on the foreign-key columns that the primary keys
 * do not lead with. BuildTargetModel describes the same entities in two passes, properties and
 * keys first and relationships second, and Entity Framework compares later models against that
 * description.
 */
using System;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Migrations;
using Microsoft.EntityFrameworkCore.Storage.ValueConversion;

namespace IFs.Data.Migrations.Basecase
{
    [DbContext(typeof(BasecaseContext))]
    [Migration("20181219173746_InitialMigration")]
    public partial class InitialMigration : Migration
    {
        /// <summary>
        /// Creates the whole schema in one pass. Tables without foreign keys come first, because
        /// SQLite declares foreign keys inside CREATE TABLE and cannot add them afterwards. Every
        /// output table must therefore follow the definition tables and RunLog it points to.
        /// </summary>
        protected override void Up(MigrationBuilder migrationBuilder)
        {
            // The four *UserInput tables share one shape, keyed by Name alone. Each input name can
            // appear only once per table, and inserting the same Name again fails instead of
            // adding a second value.
            migrationBuilder.CreateTable(
                name: "AgricultureAndLandUserInput",
                columns: table => new
                {
                    Name = table.Column<string>(type: "TEXT", nullable: false),
                    Numorandum = table.Column<string>(type: "TEXT", nullable: true),
                    Value = table.Column<double>(type: "REAL", nullable: false),
                    Unit = table.Column<string>(type: "TEXT", nullable: true),
                    Type = table.Column<int>(type: "INTEGER", nullable: false)
                },
                constraints: table =>
                {
                    // Name is the whole primary key, so a lookup by input name is answered from
                    // the key index alone. Value is a required REAL, so every row carries a
                    // number; through Entity Framework an unset double is saved as 0 rather than
                    // left empty. Type is a required INTEGER with no check constraint, so any
                    // integer is accepted, and only the reading code gives it meaning.
                    table.PrimaryKey("PK_AgricultureAndLandUserInput", x => x.Name);
                });

            // Settings are keyed by Key, so each key holds at most one value. Value may be null,
            // so readers must handle a key that exists without a value.
            migrationBuilder.CreateTable(
                name: "ConfigurationValue",
                columns: table => new
                {
                    Key = table.Column<string>(type: "TEXT", nullable: false),
                    Value = table.Column<string>(type: "TEXT", nullable: true),
                    Comment = table.Column<string>(type: "TEXT", nullable: true)
                },
                constraints: table =>
                {
                    // TEXT keys are compared with SQLite's default BINARY collation, so keys that
                    // differ only in letter case, such as "Path" and "path", are stored as two
                    // separate settings. Comment, like Value, may be null, so a setting can exist
                    // with neither a value nor a note.
                    table.PrimaryKey("PK_ConfigurationValue", x => x.Key);
                });

            // The four *Definition lookup tables share one shape. Parent is a nullable plain
            // integer with no foreign key, so a hierarchy built from it is not checked by the
            // database and may point at a missing Id.
            migrationBuilder.CreateTable(
                name: "IndustryDefinition",
                columns: table => new
                {
                    Id = table.Column<int>(type: "INTEGER", nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    Parent = table.Column<int>(type: "INTEGER", nullable: true),
                    Code = table.Column<string>(type: "TEXT", nullable: true),
                    Label = table.Column<string>(type: "TEXT", nullable: true),
                    Numeric = table.Column<int>(type: "INTEGER", nullable: true)
                },
                constraints: table =>
                {
                    // Id becomes SQLite's INTEGER PRIMARY KEY with AUTOINCREMENT, so each new
                    // definition gets a higher Id than any handed out before, even after deletes.
                    // IndustryOutputData and AgricultureAndLandOutputData point at this Id through
                    // their IndustriesId columns. Code has no unique index, so two industries can
                    // share a code and a lookup by Code may return several rows.
                    table.PrimaryKey("PK_IndustryDefinition", x => x.Id);
                });

            // Same five columns and Name key as AgricultureAndLandUserInput. Each input table
            // keeps its own key, so one Name can appear in several of these tables at once, each
            // time with its own Value, Unit and Type.
            migrationBuilder.CreateTable(
                name: "IndustryModuleUserInput",
                columns: table => new
                {
                    Name = table.Column<string>(type: "TEXT", nullable: false),
                    Numorandum = table.Column<string>(type: "TEXT", nullable: true),
                    Value = table.Column<double>(type: "REAL", nullable: false),
                    Unit = table.Column<string>(type: "TEXT", nullable: true),
                    Type = table.Column<int>(type: "INTEGER", nullable: false)
                },
                constraints: table =>
                {
                    // The key is on Name alone, so Unit and Type are stored per row and are not
                    // checked against the same Name in the other input tables.
                    table.PrimaryKey("PK_IndustryModuleUserInput", x => x.Name);
                });

            // Keyed by the calculator and parameter pair, so two calculators may each own a
            // parameter with the same name. The maxLength of 20 is recorded in the model, but
            // SQLite does not enforce a length on TEXT, so longer strings are stored unchanged.
            migrationBuilder.CreateTable(
                name: "InputForCalculator",
                columns: table => new
                {
                    CalculatorName = table.Column<string>(type: "TEXT", maxLength: 20, nullable: false),
                    ParameterName = table.Column<string>(type: "TEXT", maxLength: 20, nullable: false),
                    Value = table.Column<double>(type: "REAL", nullable: false),
                    Unit = table.Column<string>(type: "TEXT", maxLength: 20, nullable: true),
                    Type = table.Column<int>(type: "INTEGER", nullable: false),
                    Default = table.Column<double>(type: "REAL", nullable: false),
                    Minimum = table.Column<double>(type: "REAL", nullable: false),
                    Maximum = table.Column<double>(type: "REAL", nullable: false),
                    StorableInScenario = table.Column<bool>(type: "INTEGER", nullable: false)
                },
                constraints: table =>
                {
                    // Neither half of this key is generated, so both names must be set before
                    // insert.
                    table.PrimaryKey("PK_InputForCalculator", x => new { x.CalculatorName, x.ParameterName });
                });

            // One row per logged entry, with an autoincrement Id. Nothing here makes Year unique,
            // so the same year can be recorded more than once.
            migrationBuilder.CreateTable(
                name: "Iterations",
                columns: table => new
                {
                    Id = table.Column<int>(type: "INTEGER", nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    Year = table.Column<int>(type: "INTEGER", nullable: false),
                    Count = table.Column<int>(type: "INTEGER", nullable: false),
                    Path = table.Column<string>(type: "TEXT", nullable: true),
                    IndustrySolverIterations = table.Column<int>(type: "INTEGER", nullable: false),
                    FoodSolverIterations = table.Column<int>(type: "INTEGER", nullable: false),
                    AgricultureSolverIterations = table.Column<int>(type: "INTEGER", nullable: false)
                },
                constraints: table =>
                {
                    // Id is the only key, so the order of logged entries is their Id order, and
                    // because the Id is AUTOINCREMENT that order follows insertion. Year has no
                    // index, so finding the entries for one year scans the whole table. The three
                    // solver counts are required integers, written as 0 when the caller leaves
                    // them unset.
                    table.PrimaryKey("PK_Iterations", x => x.Id);
                });

            // Third of the name-keyed input tables, with the same shape as the others. A reader
            // that merges inputs from several of these tables can meet the same Name once per
            // table and must decide which value wins, because the schema ties none of them
            // together.
            migrationBuilder.CreateTable(
                name: "ModelUserInput",
                columns: table => new
                {
                    Name = table.Column<string>(type: "TEXT", nullable: false),
                    Numorandum = table.Column<string>(type: "TEXT", nullable: true),
                    Value = table.Column<double>(type: "REAL", nullable: false),
                    Unit = table.Column<string>(type: "TEXT", nullable: true),
                    Type = table.Column<int>(type: "INTEGER", nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_ModelUserInput", x => x.Name);
                });

            // Nothing makes the CountryCode and NCS pair unique, so duplicates are possible.
            // Readers that expect one suitability value per pair must choose between the rows
            // themselves.
            migrationBuilder.CreateTable(
                name: "NcsLandSuitability",
                columns: table => new
                {
                    Id = table.Column<int>(type: "INTEGER", nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    CountryCode = table.Column<string>(type: "TEXT", nullable: true),
                    NCS = table.Column<string>(type: "TEXT", nullable: true),
                    Suitability = table.Column<double>(type: "REAL", nullable: false)
                },
                constraints: table =>
                {
                    // Neither CountryCode nor NCS is indexed, so a lookup by country and solution
                    // scans every row. Suitability is a required REAL, while both text columns may
                    // be null, so a row can hold a score that names no country or no solution.
                    table.PrimaryKey("PK_NcsLandSuitability", x => x.Id);
                });

            // Same shape as IndustryDefinition. PopulationGroupOutputData refers to this Id
            // through PopulationGroupsId, and that link cascades on delete, so removing a group
            // here reaches output rows in every run.
            migrationBuilder.CreateTable(
                name: "PopulationGroupDefinition",
                columns: table => new
                {
                    Id = table.Column<int>(type: "INTEGER", nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    Parent = table.Column<int>(type: "INTEGER", nullable: true),
                    Code = table.Column<string>(type: "TEXT", nullable: true),
                    Label = table.Column<string>(type: "TEXT", nullable: true),
                    Numeric = table.Column<int>(type: "INTEGER", nullable: true)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_PopulationGroupDefinition", x => x.Id);
                });

            // Same shape as IndustryDefinition. Its Id is referenced through ProductId by both
            // AgricultureAndLandOutputData and FoodProcessingOutputData, in each case with a
            // cascading foreign key.
            migrationBuilder.CreateTable(
                name: "ProductDefinition",
                columns: table => new
                {
                    Id = table.Column<int>(type: "INTEGER", nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    Parent = table.Column<int>(type: "INTEGER", nullable: true),
                    Code = table.Column<string>(type: "TEXT", nullable: true),
                    Label = table.Column<string>(type: "TEXT", nullable: true),
                    Numeric = table.Column<int>(type: "INTEGER", nullable: true)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_ProductDefinition", x => x.Id);
                });

            // Last of the name-keyed input tables; its Name key is independent of the other input
            // tables, so the same name here and in ModelUserInput is two unrelated rows.
            migrationBuilder.CreateTable(
                name: "PublicHealthSectorUserInput",
                columns: table => new
                {
                    Name = table.Column<string>(type: "TEXT", nullable: false),
                    Numorandum = table.Column<string>(type: "TEXT", nullable: true),
                    Value = table.Column<double>(type: "REAL", nullable: false),
                    Unit = table.Column<string>(type: "TEXT", nullable: true),
                    Type = table.Column<int>(type: "INTEGER", nullable: false)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_PublicHealthSectorUserInput", x => x.Name);
                });

            // Every output table below except NitrousOxideManagementOutputData has a cascading
            // foreign key from its RegionId to this Id. In the nitrous-oxide table the region
            // reaches IndustryOutputData instead, through IndustryOutputsRegionId, and not this
            // table directly.
            migrationBuilder.CreateTable(
                name: "RegionDefinition",
                columns: table => new
                {
                    Id = table.Column<int>(type: "INTEGER", nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    Parent = table.Column<int>(type: "INTEGER", nullable: true),
                    Code = table.Column<string>(type: "TEXT", nullable: true),
                    Label = table.Column<string>(type: "TEXT", nullable: true),
                    Numeric = table.Column<int>(type: "INTEGER", nullable: true)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_RegionDefinition", x => x.Id);
                });

            // Every output table hangs off this table through RunId. With SQLite AUTOINCREMENT,
            // Ids from deleted runs are never handed out again, so old output rows cannot be
            // mistaken for a later run.
            migrationBuilder.CreateTable(
                name: "RunLog",
                columns: table => new
                {
                    Id = table.Column<int>(type: "INTEGER", nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    RunTimestamp = table.Column<DateTime>(type: "TEXT", nullable: false),
                    Version = table.Column<string>(type: "TEXT", nullable: true)
                },
                constraints: table =>
                {
                    // RunTimestamp is a DateTime held in a TEXT column, so the SQLite provider
                    // writes it as a formatted string. Id already gives runs their insertion
                    // order, so ordering by Id does not depend on how that string sorts.
                    table.PrimaryKey("PK_RunLog", x => x.Id);
                });

            // Output rows refer to years through this table's Id, not through a calendar year. A
            // YearId of 40 means the YearDefinition row whose Id is 40, whatever its Code, Label
            // or Numeric hold, so the ids only make sense next to the rows of this table.
            migrationBuilder.CreateTable(
                name: "YearDefinition",
                columns: table => new
                {
                    Id = table.Column<int>(type: "INTEGER", nullable: false)
                        .Annotation("Sqlite:Autoincrement", true),
                    Parent = table.Column<int>(type: "INTEGER", nullable: true),
                    Code = table.Column<string>(type: "TEXT", nullable: true),
                    Label = table.Column<string>(type: "TEXT", nullable: true),
                    Numeric = table.Column<int>(type: "INTEGER", nullable: true)
                },
                constraints: table =>
                {
                    table.PrimaryKey("PK_YearDefinition", x => x.Id);
                });

            // One row per run, region, year, industry and product. For example, run 3, region 12,
            // year 40, industry 5 and product 7 can hold only one row, and a second insert with
            // the same five values fails.
            migrationBuilder.CreateTable(
                name: "AgricultureAndLandOutputData",
                columns: table => new
                {
                    RunId = table.Column<int>(type: "INTEGER", nullable: false),
                    AcreageHarvested = table.Column<double>(type: "REAL", nullable: true),
                    AcreageHarvestedUnit = table.Column<string>(type: "TEXT", nullable: true),
                    YieldPerAcreHarvested = table.Column<double>(type: "REAL", nullable: true),
                    YieldPerAcreHarvestedUnit = table.Column<string>(type: "TEXT", nullable: true),
                    Emissions = table.Column<double>(type: "REAL", nullable: true),
                    EmissionsUnit = table.Column<string>(type: "TEXT", nullable: true),
                    NetEmissions = table.Column<double>(type: "REAL", nullable: true),
                    NetEmissionsUnit = table.Column<string>(type: "TEXT", nullable: true),
                    EmissionsDelta = table.Column<double>(type: "REAL", nullable: true),
                    EmissionsDeltaUnit = table.Column<string>(type: "TEXT", nullable: true),
                    CostIncurredByRegulation = table.Column<double>(type: "REAL", nullable: true),
                    CostIncurredByRegulationUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TotalCostIncurredByRegulation = table.Column<double>(type: "REAL", nullable: true),
                    TotalCostIncurredByRegulationUnit = table.Column<string>(type: "TEXT", nullable: true),
                    CostIncurredByFertilizer = table.Column<double>(type: "REAL", nullable: true),
                    CostIncurredByFertilizerUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TotalCostIncurredByFertilizer = table.Column<double>(type: "REAL", nullable: true),
                    TotalCostIncurredByFertilizerUnit = table.Column<string>(type: "TEXT", nullable: true),
                    CropCalorieProduction = table.Column<double>(type: "REAL", nullable: true),
                    CropCalorieProductionUnit = table.Column<string>(type: "TEXT", nullable: true),
                    NetGhgAboveBaseline = table.Column<double>(type: "REAL", nullable: true),
                    NetGhgAboveBaselineUnit = table.Column<string>(type: "TEXT", nullable: true),
                    RegionId = table.Column<int>(type: "INTEGER", nullable: true),
                    YearId = table.Column<int>(type: "INTEGER", nullable: true),
                    IndustriesId = table.Column<int>(type: "INTEGER", nullable: true),
                    ProductId = table.Column<int>(type: "INTEGER", nullable: true)
                },
                constraints: table =>
                {
                    // The key order starts with RunId, so the primary key index also serves
                    // lookups by run. That is why no separate RunId index is created below.
                    table.PrimaryKey("PK_AgricultureAndLandOutputData", x => new { x.RunId, x.RegionId, x.YearId, x.IndustriesId, x.ProductId });
                    // All foreign keys on this table cascade, and the same holds for most output
                    // tables. With foreign-key enforcement on, deleting one industry, product,
                    // region, year or run row also deletes every output row that uses it, across
                    // all runs.
                    table.ForeignKey(
                        name: "FK_AgricultureAndLandOutputData_IndustryDefinition_IndustriesId",
                        column: x => x.IndustriesId,
                        principalTable: "IndustryDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    // ProductDefinition is also the parent of FoodProcessingOutputData, so one
                    // product delete cascades into both the agriculture and the food outputs in
                    // the same statement.
                    table.ForeignKey(
                        name: "FK_AgricultureAndLandOutputData_ProductDefinition_ProductId",
                        column: x => x.ProductId,
                        principalTable: "ProductDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    // RegionId is declared nullable here. Under SQL rules a foreign key column
                    // holding NULL is not checked, so a row whose RegionId is null references no
                    // region and is not reached when a region is deleted.
                    table.ForeignKey(
                        name: "FK_AgricultureAndLandOutputData_RegionDefinition_RegionId",
                        column: x => x.RegionId,
                        principalTable: "RegionDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    // Deleting a RunLog row through this cascade clears that run's agriculture
                    // outputs in the same statement.
                    table.ForeignKey(
                        name: "FK_AgricultureAndLandOutputData_RunLog_RunId",
                        column: x => x.RunId,
                        principalTable: "RunLog",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    // The year link works like the region link: removing one YearDefinition row
                    // clears that year from the agriculture output of every run, region, industry
                    // and product at once.
                    table.ForeignKey(
                        name: "FK_AgricultureAndLandOutputData_YearDefinition_YearId",
                        column: x => x.YearId,
                        principalTable: "YearDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                });

            // One row per run, region and year. Every energy figure is nullable, so a row may
            // record only some of them.
            migrationBuilder.CreateTable(
                name: "EnergyOutputData",
                columns: table => new
                {
                    RunId = table.Column<int>(type: "INTEGER", nullable: false),
                    CostCapitalAdditions = table.Column<double>(type: "REAL", nullable: true),
                    CostCapitalAdditionsUnit = table.Column<string>(type: "TEXT", nullable: true),
                    CostCapitalTotal = table.Column<double>(type: "REAL", nullable: true),
                    CostCapitalTotalUnit = table.Column<string>(type: "TEXT", nullable: true),
                    CostOAMTotal = table.Column<double>(type: "REAL", nullable: true),
                    CostOAMTotalUnit = table.Column<string>(type: "TEXT", nullable: true),
                    ImportsTotal = table.Column<double>(type: "REAL", nullable: true),
                    ImportsTotalUnit = table.Column<string>(type: "TEXT", nullable: true),
                    ExportsTotal = table.Column<double>(type: "REAL", nullable: true),
                    ExportsTotalUnit = table.Column<string>(type: "TEXT", nullable: true),
                    GHGEmissions = table.Column<double>(type: "REAL", nullable: true),
                    GHGEmissionsUnit = table.Column<string>(type: "TEXT", nullable: true),
                    DirectEmissions = table.Column<double>(type: "REAL", nullable: true),
                    DirectEmissionsUnit = table.Column<string>(type: "TEXT", nullable: true),
                    Supply = table.Column<double>(type: "REAL", nullable: true),
                    SupplyUnit = table.Column<string>(type: "TEXT", nullable: true),
                    Demand = table.Column<double>(type: "REAL", nullable: true),
                    DemandUnit = table.Column<string>(type: "TEXT", nullable: true),
                    GHGCumulativeDiffFromRef = table.Column<double>(type: "REAL", nullable: true),
                    GHGCumulativeDiffFromRefUnit = table.Column<string>(type: "TEXT", nullable: true),
                    CostCumulativeDiffFromRef = table.Column<double>(type: "REAL", nullable: true),
                    CostCumulativeDiffFromRefUnit = table.Column<string>(type: "TEXT", nullable: true),
                    ExportedUsedResourceCO2 = table.Column<double>(type: "REAL", nullable: true),
                    ExportedUsedResourceCO2Unit = table.Column<string>(type: "TEXT", nullable: true),
                    ExportedRenewablesMW = table.Column<double>(type: "REAL", nullable: true),
                    ExportedRenewablesMWUnit = table.Column<string>(type: "TEXT", nullable: true),
                    ExportedRenewablesGWh = table.Column<double>(type: "REAL", nullable: true),
                    ExportedRenewablesGWhUnit = table.Column<string>(type: "TEXT", nullable: true),
                    RegionId = table.Column<int>(type: "INTEGER", nullable: true),
                    YearId = table.Column<int>(type: "INTEGER", nullable: true)
                },
                constraints: table =>
                {
                    // Same three-part key as the health, temperature, transport, industry-output
                    // and NCS tables. A run can hold one energy row for each region and year pair.
                    table.PrimaryKey("PK_EnergyOutputData", x => new { x.RunId, x.RegionId, x.YearId });
                    // Region link for energy rows. With Cascade, deleting region 12, for example,
                    // removes its energy rows for all runs and all years together, so a region
                    // should only be removed once its outputs are no longer needed.
                    table.ForeignKey(
                        name: "FK_EnergyOutputData_RegionDefinition_RegionId",
                        column: x => x.RegionId,
                        principalTable: "RegionDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    // RunId leads the energy key, so the cascade from RunLog finds a run's energy
                    // rows through the primary key index without the need for an index of its own.
                    table.ForeignKey(
                        name: "FK_EnergyOutputData_RunLog_RunId",
                        column: x => x.RunId,
                        principalTable: "RunLog",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    table.ForeignKey(
                        name: "FK_EnergyOutputData_YearDefinition_YearId",
                        column: x => x.YearId,
                        principalTable: "YearDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                });

            // Food rows are split further by product, so one run, region and year pair can have
            // many rows, one for each product.
            migrationBuilder.CreateTable(
                name: "FoodProcessingOutputData",
                columns: table => new
                {
                    RunId = table.Column<int>(type: "INTEGER", nullable: false),
                    FutureDemand = table.Column<double>(type: "REAL", nullable: true),
                    FutureDemandUnit = table.Column<string>(type: "TEXT", nullable: true),
                    FutureDemandCalories = table.Column<double>(type: "REAL", nullable: true),
                    FutureDemandCaloriesUnit = table.Column<string>(type: "TEXT", nullable: true),
                    Supply = table.Column<double>(type: "REAL", nullable: true),
                    SupplyUnit = table.Column<string>(type: "TEXT", nullable: true),
                    SupplyCalories = table.Column<double>(type: "REAL", nullable: true),
                    SupplyCaloriesUnit = table.Column<string>(type: "TEXT", nullable: true),
                    Price = table.Column<double>(type: "REAL", nullable: true),
                    PriceUnit = table.Column<string>(type: "TEXT", nullable: true),
                    SupplyMetRatio = table.Column<double>(type: "REAL", nullable: true),
                    SupplyMetRatioUnit = table.Column<string>(type: "TEXT", nullable: true),
                    GHGEmissions = table.Column<double>(type: "REAL", nullable: true),
                    GHGEmissionsUnit = table.Column<string>(type: "TEXT", nullable: true),
                    GHGCumulativeDiffFromRef = table.Column<double>(type: "REAL", nullable: true),
                    GHGCumulativeDiffFromRefUnit = table.Column<string>(type: "TEXT", nullable: true),
                    CostIncurredByRegulation = table.Column<double>(type: "REAL", nullable: true),
                    CostIncurredByRegulationUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TotalCostIncurredByRegulation = table.Column<double>(type: "REAL", nullable: true),
                    TotalCostIncurredByRegulationUnit = table.Column<string>(type: "TEXT", nullable: true),
                    PopulationPlanningOutputPopulation = table.Column<double>(type: "REAL", nullable: true),
                    PopulationPlanningOutputPopulationUnit = table.Column<string>(type: "TEXT", nullable: true),
                    RegionId = table.Column<int>(type: "INTEGER", nullable: true),
                    YearId = table.Column<int>(type: "INTEGER", nullable: true),
                    ProductId = table.Column<int>(type: "INTEGER", nullable: true)
                },
                constraints: table =>
                {
                    // ProductId is part of the key, so the same product cannot appear twice for
                    // one run, region and year.
                    table.PrimaryKey("PK_FoodProcessingOutputData", x => new { x.RunId, x.RegionId, x.YearId, x.ProductId });
                    // ProductId is the last of the four key columns, so a product delete cannot
                    // seek the primary key index; it relies on the separate ProductId index
                    // created further down.
                    table.ForeignKey(
                        name: "FK_FoodProcessingOutputData_ProductDefinition_ProductId",
                        column: x => x.ProductId,
                        principalTable: "ProductDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    // Region link for food rows. One region delete removes every product's rows
                    // for that region in every run and year.
                    table.ForeignKey(
                        name: "FK_FoodProcessingOutputData_RegionDefinition_RegionId",
                        column: x => x.RegionId,
                        principalTable: "RegionDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    // Deleting a run through this cascade clears its food rows for all products,
                    // and because RunId leads the four-column key those rows are found through the
                    // key index.
                    table.ForeignKey(
                        name: "FK_FoodProcessingOutputData_RunLog_RunId",
                        column: x => x.RunId,
                        principalTable: "RunLog",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    table.ForeignKey(
                        name: "FK_FoodProcessingOutputData_YearDefinition_YearId",
                        column: x => x.YearId,
                        principalTable: "YearDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                });

            // One health row per run, region and year. Both yearly and "Total" cumulative figures
            // are stored side by side, and nothing in the schema ties one to the other.
            migrationBuilder.CreateTable(
                name: "HealthOutputData",
                columns: table => new
                {
                    RunId = table.Column<int>(type: "INTEGER", nullable: false),
                    HealthCostSavedAndFoodSpoilage = table.Column<double>(type: "REAL", nullable: true),
                    HealthCostSavedAndFoodSpoilageUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TotalCumulativeCostSavedAndFoodSpoilage = table.Column<double>(type: "REAL", nullable: true),
                    TotalCumulativeCostSavedAndFoodSpoilageUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TotalFoodSpoilageSaved = table.Column<double>(type: "REAL", nullable: true),
                    TotalFoodSpoilageSavedUnit = table.Column<string>(type: "TEXT", nullable: true),
                    HealthCostSavedFromDiet = table.Column<double>(type: "REAL", nullable: true),
                    HealthCostSavedFromDietUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TotalHealthCostSavedFromDiet = table.Column<double>(type: "REAL", nullable: true),
                    TotalHealthCostSavedFromDietUnit = table.Column<string>(type: "TEXT", nullable: true),
                    HealthCostSavedFromVSL = table.Column<double>(type: "REAL", nullable: true),
                    HealthCostSavedFromVSLUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TotalHealthCostSavedFromVSL = table.Column<double>(type: "REAL", nullable: true),
                    TotalHealthCostSavedFromVSLUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TotalPMAbatementCost = table.Column<double>(type: "REAL", nullable: true),
                    TotalPMAbatementCostUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TotalAccidentsAbatementCost = table.Column<double>(type: "REAL", nullable: true),
                    TotalAccidentsAbatementCostUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TotalWaterSanitationAbatementCost = table.Column<double>(type: "REAL", nullable: true),
                    TotalWaterSanitationAbatementCostUnit = table.Column<string>(type: "TEXT", nullable: true),
                    PMEmissions = table.Column<double>(type: "REAL", nullable: true),
                    PMEmissionsUnit = table.Column<string>(type: "TEXT", nullable: true),
                    Population = table.Column<double>(type: "REAL", nullable: true),
                    PopulationUnit = table.Column<string>(type: "TEXT", nullable: true),
                    WorkingAgePopulation = table.Column<double>(type: "REAL", nullable: true),
                    WorkingAgePopulationUnit = table.Column<string>(type: "TEXT", nullable: true),
                    RegionId = table.Column<int>(type: "INTEGER", nullable: true),
                    YearId = table.Column<int>(type: "INTEGER", nullable: true)
                },
                constraints: table =>
                {
                    // Health rows use the same run, region and year key as energy rows, so a join
                    // of the two tables on those three columns pairs at most one row from each
                    // side.
                    table.PrimaryKey("PK_HealthOutputData", x => new { x.RunId, x.RegionId, x.YearId });
                    table.ForeignKey(
                        name: "FK_HealthOutputData_RegionDefinition_RegionId",
                        column: x => x.RegionId,
                        principalTable: "RegionDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    // Cascade from RunLog clears only the deleted run's health rows; the
                    // cumulative Total columns of other runs sit in their own rows and are left as
                    // they were.
                    table.ForeignKey(
                        name: "FK_HealthOutputData_RunLog_RunId",
                        column: x => x.RunId,
                        principalTable: "RunLog",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    table.ForeignKey(
                        name: "FK_HealthOutputData_YearDefinition_YearId",
                        column: x => x.YearId,
                        principalTable: "YearDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                });

            // Holds one exported accident-cost figure per run, region and year. It is keyed like
            // IndustryOutputData but without the industry, so it keeps a single value summed over
            // no particular industry.
            migrationBuilder.CreateTable(
                name: "IndustryOutput",
                columns: table => new
                {
                    RunId = table.Column<int>(type: "INTEGER", nullable: false),
                    ExportedAccidentCostsForOtherRegions = table.Column<double>(type: "REAL", nullable: true),
                    ExportedAccidentCostsForOtherRegionsUnit = table.Column<string>(type: "TEXT", nullable: true),
                    RegionId = table.Column<int>(type: "INTEGER", nullable: true),
                    YearId = table.Column<int>(type: "INTEGER", nullable: true)
                },
                constraints: table =>
                {
                    // Without an IndustriesId column this key cannot name an industry. Joined to
                    // IndustryOutputData on run, region and year, one row here matches every
                    // industry row for that triple; with 8 industries, for example, it matches 8
                    // rows.
                    table.PrimaryKey("PK_IndustryOutput", x => new { x.RunId, x.RegionId, x.YearId });
                    table.ForeignKey(
                        name: "FK_IndustryOutput_RegionDefinition_RegionId",
                        column: x => x.RegionId,
                        principalTable: "RegionDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    // No other table points at IndustryOutput, so removing a run through this
                    // cascade deletes these rows with no further effect.
                    table.ForeignKey(
                        name: "FK_IndustryOutput_RunLog_RunId",
                        column: x => x.RunId,
                        principalTable: "RunLog",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    table.ForeignKey(
                        name: "FK_IndustryOutput_YearDefinition_YearId",
                        column: x => x.YearId,
                        principalTable: "YearDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                });

            // Industry rows are split by run, region, year and industry.
            // NitrousOxideManagementOutputData below points at this table, so this table must be
            // created first.
            migrationBuilder.CreateTable(
                name: "IndustryOutputData",
                columns: table => new
                {
                    RunId = table.Column<int>(type: "INTEGER", nullable: false),
                    ValueAdded = table.Column<double>(type: "REAL", nullable: true),
                    ValueAddedUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TotalOutput = table.Column<double>(type: "REAL", nullable: true),
                    TotalOutputUnit = table.Column<string>(type: "TEXT", nullable: true),
                    FinalDemand = table.Column<double>(type: "REAL", nullable: true),
                    FinalDemandUnit = table.Column<string>(type: "TEXT", nullable: true),
                    IntermediateDemand = table.Column<double>(type: "REAL", nullable: true),
                    IntermediateDemandUnit = table.Column<string>(type: "TEXT", nullable: true),
                    Exports = table.Column<double>(type: "REAL", nullable: true),
                    ExportsUnit = table.Column<string>(type: "TEXT", nullable: true),
                    Capital = table.Column<double>(type: "REAL", nullable: true),
                    CapitalUnit = table.Column<string>(type: "TEXT", nullable: true),
                    CapitalSubstituted = table.Column<double>(type: "REAL", nullable: true),
                    CapitalSubstitutedUnit = table.Column<string>(type: "TEXT", nullable: true),
                    WorkerCapitalAccident = table.Column<double>(type: "REAL", nullable: true),
                    WorkerCapitalAccidentUnit = table.Column<string>(type: "TEXT", nullable: true),
                    WorkerCapitalSubstituted = table.Column<double>(type: "REAL", nullable: true),
                    WorkerCapitalSubstitutedUnit = table.Column<string>(type: "TEXT", nullable: true),
                    AccidentCost = table.Column<double>(type: "REAL", nullable: true),
                    AccidentCostUnit = table.Column<string>(type: "TEXT", nullable: true),
                    AccidentCostInflated = table.Column<double>(type: "REAL", nullable: true),
                    AccidentCostInflatedUnit = table.Column<string>(type: "TEXT", nullable: true),
                    BaselineAccidentCost = table.Column<double>(type: "REAL", nullable: true),
                    BaselineAccidentCostUnit = table.Column<string>(type: "TEXT", nullable: true),
                    BaselineAccidentCostInfl = table.Column<double>(type: "REAL", nullable: true),
                    BaselineAccidentCostInflUnit = table.Column<string>(type: "TEXT", nullable: true),
                    ProductivityLossAccidentCostInflated = table.Column<double>(type: "REAL", nullable: true),
                    ProductivityLossAccidentCostInflatedUnit = table.Column<string>(type: "TEXT", nullable: true),
                    BaselineProductivityLossAccidentCostInfl = table.Column<double>(type: "REAL", nullable: true),
                    BaselineProductivityLossAccidentCostInflUnit = table.Column<string>(type: "TEXT", nullable: true),
                    CumulativeAbatementCostsRelative = table.Column<double>(type: "REAL", nullable: true),
                    CumulativeAbatementCostsRelativeUnit = table.Column<string>(type: "TEXT", nullable: true),
                    RegionId = table.Column<int>(type: "INTEGER", nullable: true),
                    YearId = table.Column<int>(type: "INTEGER", nullable: true),
                    IndustriesId = table.Column<int>(type: "INTEGER", nullable: true)
                },
                constraints: table =>
                {
                    // The four columns in this key are the principal columns targeted by the
                    // composite foreign key from NitrousOxideManagementOutputData.
                    table.PrimaryKey("PK_IndustryOutputData", x => new { x.RunId, x.RegionId, x.YearId, x.IndustriesId });
                    // Deleting an IndustryDefinition row cascades here and removes that industry's
                    // rows in every run. If a removed row is still referenced by a nitrous-oxide
                    // row through its Restrict link, that reference makes the whole industry
                    // delete fail.
                    table.ForeignKey(
                        name: "FK_IndustryOutputData_IndustryDefinition_IndustriesId",
                        column: x => x.IndustriesId,
                        principalTable: "IndustryDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    // A region delete behaves the same way: the cascade reaches these rows, and
                    // any nitrous-oxide row still linked to one of them through the Restrict
                    // foreign key stops the delete.
                    table.ForeignKey(
                        name: "FK_IndustryOutputData_RegionDefinition_RegionId",
                        column: x => x.RegionId,
                        principalTable: "RegionDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    // Deleting a run cascades here as well, but the nitrous-oxide table's own
                    // Restrict link to RunLog already stops that delete while nitrous rows of the
                    // run exist, so those go first.
                    table.ForeignKey(
                        name: "FK_IndustryOutputData_RunLog_RunId",
                        column: x => x.RunId,
                        principalTable: "RunLog",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    table.ForeignKey(
                        name: "FK_IndustryOutputData_YearDefinition_YearId",
                        column: x => x.YearId,
                        principalTable: "YearDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                });

            // Keyed by run, region and year only, so each run can hold just one NCS row per region
            // and year, whatever its Name. Value is non-nullable and defaults to 0 when unset.
            migrationBuilder.CreateTable(
                name: "NCSInputOutputData",
                columns: table => new
                {
                    RunId = table.Column<int>(type: "INTEGER", nullable: false),
                    NCSState = table.Column<int>(type: "INTEGER", nullable: true),
                    Name = table.Column<string>(type: "TEXT", nullable: true),
                    Value = table.Column<double>(type: "REAL", nullable: false),
                    Unit = table.Column<string>(type: "TEXT", nullable: true),
                    Description = table.Column<string>(type: "TEXT", nullable: true),
                    RegionId = table.Column<int>(type: "INTEGER", nullable: true),
                    YearId = table.Column<int>(type: "INTEGER", nullable: true)
                },
                constraints: table =>
                {
                    // NCSState is a nullable integer with no check or foreign key, so the database
                    // accepts any integer or none at all; only the reading code gives its values
                    // meaning.
                    table.PrimaryKey("PK_NCSInputOutputData", x => new { x.RunId, x.RegionId, x.YearId });
                    table.ForeignKey(
                        name: "FK_NCSInputOutputData_RegionDefinition_RegionId",
                        column: x => x.RegionId,
                        principalTable: "RegionDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    table.ForeignKey(
                        name: "FK_NCSInputOutputData_RunLog_RunId",
                        column: x => x.RunId,
                        principalTable: "RunLog",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    table.ForeignKey(
                        name: "FK_NCSInputOutputData_YearDefinition_YearId",
                        column: x => x.YearId,
                        principalTable: "YearDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                });

            // Unlike most output tables, the key columns here are declared non-nullable, so every
            // row must carry a run, region, year and industry.
            migrationBuilder.CreateTable(
                name: "NitrousOxideManagementOutputData",
                columns: table => new
                {
                    RunId = table.Column<int>(type: "INTEGER", nullable: false),
                    RegionId = table.Column<int>(type: "INTEGER", nullable: false),
                    YearId = table.Column<int>(type: "INTEGER", nullable: false),
                    IndustriesId = table.Column<int>(type: "INTEGER", nullable: false),
                    TotalOutput = table.Column<double>(type: "REAL", nullable: true),
                    TotalOutputUnit = table.Column<string>(type: "TEXT", nullable: true),
                    CapitalSubstitution = table.Column<double>(type: "REAL", nullable: true),
                    CapitalSubstitutionUnit = table.Column<string>(type: "TEXT", nullable: true),
                    Pollution = table.Column<double>(type: "REAL", nullable: true),
                    PollutionUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TotalAbatementCosts = table.Column<double>(type: "REAL", nullable: true),
                    TotalAbatementCostsUnit = table.Column<string>(type: "TEXT", nullable: true),
                    CumulativeAbatementCostsRelative = table.Column<double>(type: "REAL", nullable: true),
                    CumulativeAbatementCostsRelativeUnit = table.Column<string>(type: "TEXT", nullable: true),
                    IndustryOutputsRegionId = table.Column<int>(type: "INTEGER", nullable: true),
                    IndustryOutputsYearId = table.Column<int>(type: "INTEGER", nullable: true),
                    IndustryOutputsIndustriesId = table.Column<int>(type: "INTEGER", nullable: true)
                },
                constraints: table =>
                {
                    // The key's RegionId, YearId and IndustriesId have no foreign keys of their
                    // own, so the database does not check them against the definition tables. The
                    // link to an industry output row uses the separate IndustryOutputs columns,
                    // which may hold values different from the key.
                    table.PrimaryKey("PK_NitrousOxideManagementOutputData", x => new { x.RunId, x.RegionId, x.YearId, x.IndustriesId });
                    // Uses Restrict rather than Cascade. Deleting a referenced industry output row
                    // fails while any row here still points at it.
                    table.ForeignKey(
                        name: "FK_NitrousOxideManagementOutputData_IndustryOutputData_IndustryOutputsRegionId_IndustryOutputsYearId_IndustryOutputsIndustriesId",
                        columns: x => new { x.RunId, x.IndustryOutputsRegionId, x.IndustryOutputsYearId, x.IndustryOutputsIndustriesId },
                        principalTable: "IndustryOutputData",
                        principalColumns: new[] { "RunId", "RegionId", "YearId", "IndustriesId" },
                        onDelete: ReferentialAction.Restrict);
                    // Also Restrict. Deleting a RunLog row fails while nitrous-oxide rows for that
                    // run remain, so those rows must be deleted first. The other output tables
                    // clear themselves through cascade.
                    table.ForeignKey(
                        name: "FK_NitrousOxideManagementOutputData_RunLog_RunId",
                        column: x => x.RunId,
                        principalTable: "RunLog",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Restrict);
                });

            // One temperature row per run, region and year. The lagged base-case value sits next
            // to the current one in the same row.
            migrationBuilder.CreateTable(
                name: "OutputTemperature",
                columns: table => new
                {
                    RunId = table.Column<int>(type: "INTEGER", nullable: false),
                    Temperature = table.Column<double>(type: "REAL", nullable: true),
                    TemperatureUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TemperatureBasecaseLag = table.Column<double>(type: "REAL", nullable: true),
                    TemperatureBasecaseLagUnit = table.Column<string>(type: "TEXT", nullable: true),
                    RegionId = table.Column<int>(type: "INTEGER", nullable: true),
                    YearId = table.Column<int>(type: "INTEGER", nullable: true)
                },
                constraints: table =>
                {
                    // Temperature rows share the three-part key with energy, health and transport
                    // rows, so all four tables can be joined directly on run, region and year, one
                    // row per table for each triple.
                    table.PrimaryKey("PK_OutputTemperature", x => new { x.RunId, x.RegionId, x.YearId });
                    table.ForeignKey(
                        name: "FK_OutputTemperature_RegionDefinition_RegionId",
                        column: x => x.RegionId,
                        principalTable: "RegionDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    table.ForeignKey(
                        name: "FK_OutputTemperature_RunLog_RunId",
                        column: x => x.RunId,
                        principalTable: "RunLog",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    table.ForeignKey(
                        name: "FK_OutputTemperature_YearDefinition_YearId",
                        column: x => x.YearId,
                        principalTable: "YearDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                });

            // Keyed by run, region, year and population group, with all four columns non-nullable.
            // For example, 4 regions, 10 years and 3 groups give up to 120 rows per run.
            migrationBuilder.CreateTable(
                name: "PopulationGroupOutputData",
                columns: table => new
                {
                    RunId = table.Column<int>(type: "INTEGER", nullable: false),
                    RegionId = table.Column<int>(type: "INTEGER", nullable: false),
                    YearId = table.Column<int>(type: "INTEGER", nullable: false),
                    PopulationGroupsId = table.Column<int>(type: "INTEGER", nullable: false),
                    Education = table.Column<double>(type: "REAL", nullable: true),
                    EducationUnit = table.Column<string>(type: "TEXT", nullable: true),
                    EducationCost = table.Column<double>(type: "REAL", nullable: true),
                    EducationCostUnit = table.Column<string>(type: "TEXT", nullable: true),
                    CostSaving = table.Column<double>(type: "REAL", nullable: true),
                    CostSavingUnit = table.Column<string>(type: "TEXT", nullable: true),
                    LifeExpectancyHealthSpending = table.Column<double>(type: "REAL", nullable: true),
                    LifeExpectancyHealthSpendingUnit = table.Column<string>(type: "TEXT", nullable: true),
                    HealthSpendingPerCapita = table.Column<double>(type: "REAL", nullable: true),
                    HealthSpendingPerCapitaUnit = table.Column<string>(type: "TEXT", nullable: true),
                    HealthSpendingPerCapitaDollar = table.Column<double>(type: "REAL", nullable: true),
                    HealthSpendingPerCapitaDollarUnit = table.Column<string>(type: "TEXT", nullable: true),
                    IncomeLowerCI = table.Column<double>(type: "REAL", nullable: true),
                    IncomeLowerCIUnit = table.Column<string>(type: "TEXT", nullable: true),
                    DailyCaloriesLAEP = table.Column<double>(type: "REAL", nullable: true),
                    DailyCaloriesLAEPUnit = table.Column<string>(type: "TEXT", nullable: true),
                    LAEPPerCapita = table.Column<double>(type: "REAL", nullable: true),
                    LAEPPerCapitaUnit = table.Column<string>(type: "TEXT", nullable: true),
                    LAEPPerCapitaDollar = table.Column<double>(type: "REAL", nullable: true),
                    LAEPPerCapitaDollarUnit = table.Column<string>(type: "TEXT", nullable: true),
                    LAElderly = table.Column<double>(type: "REAL", nullable: true),
                    LAElderlyUnit = table.Column<string>(type: "TEXT", nullable: true),
                    LANotElderly = table.Column<double>(type: "REAL", nullable: true),
                    LANotElderlyUnit = table.Column<string>(type: "TEXT", nullable: true),
                    FoodNotSpoiled = table.Column<double>(type: "REAL", nullable: true),
                    FoodNotSpoiledUnit = table.Column<string>(type: "TEXT", nullable: true),
                    FoodNotSpoiledCosts = table.Column<double>(type: "REAL", nullable: true),
                    FoodNotSpoiledCostsUnit = table.Column<string>(type: "TEXT", nullable: true),
                    SytelorRetireeSSN = table.Column<double>(type: "REAL", nullable: true),
                    SytelorRetireeSSNUnit = table.Column<string>(type: "TEXT", nullable: true),
                    SytelorRetireeSSNDollar = table.Column<double>(type: "REAL", nullable: true),
                    SytelorRetireeSSNDollarUnit = table.Column<string>(type: "TEXT", nullable: true),
                    SavingsElderlyCareExpenses = table.Column<double>(type: "REAL", nullable: true),
                    SavingsElderlyCareExpensesUnit = table.Column<string>(type: "TEXT", nullable: true),
                    UnemployedLAEPPerCapita = table.Column<double>(type: "REAL", nullable: true),
                    UnemployedLAEPPerCapitaUnit = table.Column<string>(type: "TEXT", nullable: true),
                    UnemployedLAEP = table.Column<double>(type: "REAL", nullable: true),
                    UnemployedLAEPUnit = table.Column<string>(type: "TEXT", nullable: true),
                    UnemployedValue = table.Column<double>(type: "REAL", nullable: true),
                    UnemployedValueUnit = table.Column<string>(type: "TEXT", nullable: true),
                    BaselineCaloriesPerCapLAEPIntake = table.Column<double>(type: "REAL", nullable: true),
                    BaselineCaloriesPerCapLAEPIntakeUnit = table.Column<string>(type: "TEXT", nullable: true),
                    CaloricIntake = table.Column<double>(type: "REAL", nullable: true),
                    CaloricIntakeUnit = table.Column<string>(type: "TEXT", nullable: true),
                    CaloricIntakeAbateCostRelative = table.Column<double>(type: "REAL", nullable: true),
                    CaloricIntakeAbateCostRelativeUnit = table.Column<string>(type: "TEXT", nullable: true),
                    AgePop = table.Column<double>(type: "REAL", nullable: true),
                    AgePopUnit = table.Column<string>(type: "TEXT", nullable: true),
                    IFsPopulationAccidentalDeaths = table.Column<double>(type: "REAL", nullable: true),
                    IFsPopulationAccidentalDeathsUnit = table.Column<string>(type: "TEXT", nullable: true),
                    BaselineAgePop = table.Column<double>(type: "REAL", nullable: true),
                    BaselineAgePopUnit = table.Column<string>(type: "TEXT", nullable: true),
                    BaselineIFsPopulationAccidentalDeaths = table.Column<double>(type: "REAL", nullable: true),
                    BaselineIFsPopulationAccidentalDeathsUnit = table.Column<string>(type: "TEXT", nullable: true),
                    DeathAccidentGrimReaperCost = table.Column<double>(type: "REAL", nullable: true),
                    DeathAccidentGrimReaperCostUnit = table.Column<string>(type: "TEXT", nullable: true),
                    DeathAccidentGrimReaperCostNonActualized = table.Column<double>(type: "REAL", nullable: true),
                    DeathAccidentGrimReaperCostNonActualizedUnit = table.Column<string>(type: "TEXT", nullable: true),
                    BaselineDeathAccidentGrimReaperCost = table.Column<double>(type: "REAL", nullable: true),
                    BaselineDeathAccidentGrimReaperCostUnit = table.Column<string>(type: "TEXT", nullable: true),
                    BaselineDeathAccidentGrimReaperCostNonActualized = table.Column<double>(type: "REAL", nullable: true),
                    BaselineDeathAccidentGrimReaperCostNonActualizedUnit = table.Column<string>(type: "TEXT", nullable: true),
                    IFsPopulationAccidentalDeathsFromIndustryRegulation = table.Column<double>(type: "REAL", nullable: true),
                    IFsPopulationAccidentalDeathsFromIndustryRegulationUnit = table.Column<string>(type: "TEXT", nullable: true),
                    RegulationDeltaAccidentDeathsNonActualized = table.Column<double>(type: "REAL", nullable: true),
                    RegulationDeltaAccidentDeathsNonActualizedUnit = table.Column<string>(type: "TEXT", nullable: true),
                    DeathAccidentGrimReaperRegulationCost = table.Column<double>(type: "REAL", nullable: true),
                    DeathAccidentGrimReaperRegulationCostUnit = table.Column<string>(type: "TEXT", nullable: true),
                    DeathAccidentGrimReaperRegulationCostNonActualized = table.Column<double>(type: "REAL", nullable: true),
                    DeathAccidentGrimReaperRegulationCostNonActualizedUnit = table.Column<string>(type: "TEXT", nullable: true),
                    BaselineIFsPopulationAccidentalDeathsFromIndustryRegulation = table.Column<double>(type: "REAL", nullable: true),
                    BaselineIFsPopulationAccidentalDeathsFromIndustryRegulationUnit = table.Column<string>(type: "TEXT", nullable: true),
                    BaselineRegulationDeltaAccidentDeathsNonActualized = table.Column<double>(type: "REAL", nullable: true),
                    BaselineRegulationDeltaAccidentDeathsNonActualizedUnit = table.Column<string>(type: "TEXT", nullable: true),
                    BaselineDeathAccidentGrimReaperRegulation = table.Column<double>(type: "REAL", nullable: true),
                    BaselineDeathAccidentGrimReaperRegulationUnit = table.Column<string>(type: "TEXT", nullable: true),
                    BaselineDeathAccidentGrimReaperRegulationNonActualized = table.Column<double>(type: "REAL", nullable: true),
                    BaselineDeathAccidentGrimReaperRegulationNonActualizedUnit = table.Column<string>(type: "TEXT", nullable: true)
                },
                constraints: table =>
                {
                    // Deleting a population group cascades here, so all of its rows across every
                    // run are removed.
                    table.PrimaryKey("PK_PopulationGroupOutputData", x => new { x.RunId, x.RegionId, x.YearId, x.PopulationGroupsId });
                    // PopulationGroupsId is the last key column, so a population group delete
                    // finds its rows through the PopulationGroupsId index created below, not
                    // through the primary key.
                    table.ForeignKey(
                        name: "FK_PopulationGroupOutputData_PopulationGroupDefinition_PopulationGroupsId",
                        column: x => x.PopulationGroupsId,
                        principalTable: "PopulationGroupDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    // RegionId is declared non-nullable in this table, so every row must name a
                    // region, and with foreign-key enforcement on that region must exist in
                    // RegionDefinition.
                    table.ForeignKey(
                        name: "FK_PopulationGroupOutputData_RegionDefinition_RegionId",
                        column: x => x.RegionId,
                        principalTable: "RegionDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    table.ForeignKey(
                        name: "FK_PopulationGroupOutputData_RunLog_RunId",
                        column: x => x.RunId,
                        principalTable: "RunLog",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    table.ForeignKey(
                        name: "FK_PopulationGroupOutputData_YearDefinition_YearId",
                        column: x => x.YearId,
                        principalTable: "YearDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                });

            // One transport row per run, region and year. Per-capita columns are stored alongside
            // the totals instead of being computed, so the two can drift if only one is updated.
            migrationBuilder.CreateTable(
                name: "TransportationOutputData",
                columns: table => new
                {
                    RunId = table.Column<int>(type: "INTEGER", nullable: false),
                    TransportationCostNonMotorized = table.Column<double>(type: "REAL", nullable: true),
                    TransportationCostNonMotorizedUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationCostNonMotorizedPerCapita = table.Column<double>(type: "REAL", nullable: true),
                    TransportationCostNonMotorizedPerCapitaUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationCostMotorized = table.Column<double>(type: "REAL", nullable: true),
                    TransportationCostMotorizedUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationCostMotorizedPerCapita = table.Column<double>(type: "REAL", nullable: true),
                    TransportationCostMotorizedPerCapitaUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationCostTransit = table.Column<double>(type: "REAL", nullable: true),
                    TransportationCostTransitUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationCostTransitPerCapita = table.Column<double>(type: "REAL", nullable: true),
                    TransportationCostTransitPerCapitaUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationCostInfrastructure = table.Column<double>(type: "REAL", nullable: true),
                    TransportationCostInfrastructureUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationCostInfrastructurePerCapita = table.Column<double>(type: "REAL", nullable: true),
                    TransportationCostInfrastructurePerCapitaUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationCostFleetMaintenance = table.Column<double>(type: "REAL", nullable: true),
                    TransportationCostFleetMaintenanceUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationCostFleetMaintenancePerCapita = table.Column<double>(type: "REAL", nullable: true),
                    TransportationCostFleetMaintenancePerCapitaUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationCostEnergy = table.Column<double>(type: "REAL", nullable: true),
                    TransportationCostEnergyUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationCostEnergyPerCapita = table.Column<double>(type: "REAL", nullable: true),
                    TransportationCostEnergyPerCapitaUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationCostAccidental = table.Column<double>(type: "REAL", nullable: true),
                    TransportationCostAccidentalUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationDistanceNonMotorized = table.Column<double>(type: "REAL", nullable: true),
                    TransportationDistanceNonMotorizedUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationDistanceNonMotorizedPerCapita = table.Column<double>(type: "REAL", nullable: true),
                    TransportationDistanceNonMotorizedPerCapitaUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationDistanceMotorized = table.Column<double>(type: "REAL", nullable: true),
                    TransportationDistanceMotorizedUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationDistanceMotorizedPerCapita = table.Column<double>(type: "REAL", nullable: true),
                    TransportationDistanceMotorizedPerCapitaUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationDistancePublicTransit = table.Column<double>(type: "REAL", nullable: true),
                    TransportationDistancePublicTransitUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationDistancePublicTransitPerCapita = table.Column<double>(type: "REAL", nullable: true),
                    TransportationDistancePublicTransitPerCapitaUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationDistancePassenger = table.Column<double>(type: "REAL", nullable: true),
                    TransportationDistancePassengerUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationDistancePassengerPerCapita = table.Column<double>(type: "REAL", nullable: true),
                    TransportationDistancePassengerPerCapitaUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationDistanceFreight = table.Column<double>(type: "REAL", nullable: true),
                    TransportationDistanceFreightUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationDistanceFreightPerCapita = table.Column<double>(type: "REAL", nullable: true),
                    TransportationDistanceFreightPerCapitaUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationAccidentAccidents = table.Column<double>(type: "REAL", nullable: true),
                    TransportationAccidentAccidentsUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationAccidentDeaths = table.Column<double>(type: "REAL", nullable: true),
                    TransportationAccidentDeathsUnit = table.Column<string>(type: "TEXT", nullable: true),
                    TransportationAccidentDeathsPerCapita = table.Column<double>(type: "REAL", nullable: true),
                    TransportationAccidentDeathsPerCapitaUnit = table.Column<string>(type: "TEXT", nullable: true),
                    RegionId = table.Column<int>(type: "INTEGER", nullable: true),
                    YearId = table.Column<int>(type: "INTEGER", nullable: true)
                },
                constraints: table =>
                {
                    // Transport rows are keyed like temperature and energy rows, so accidents,
                    // deaths, distances and costs for one run, region and year all sit in a single
                    // row and are replaced together.
                    table.PrimaryKey("PK_TransportationOutputData", x => new { x.RunId, x.RegionId, x.YearId });
                    table.ForeignKey(
                        name: "FK_TransportationOutputData_RegionDefinition_RegionId",
                        column: x => x.RegionId,
                        principalTable: "RegionDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    table.ForeignKey(
                        name: "FK_TransportationOutputData_RunLog_RunId",
                        column: x => x.RunId,
                        principalTable: "RunLog",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                    table.ForeignKey(
                        name: "FK_TransportationOutputData_YearDefinition_YearId",
                        column: x => x.YearId,
                        principalTable: "YearDefinition",
                        principalColumn: "Id",
                        onDelete: ReferentialAction.Cascade);
                });

            // Each non-leading foreign-key column gets its own index. This keeps cascade deletes
            // from the definition tables, and joins on them, from scanning the whole output table.
            migrationBuilder.CreateIndex(
                name: "IX_AgricultureAndLandOutputData_IndustriesId",
                table: "AgricultureAndLandOutputData",
                column: "IndustriesId");

            // ProductId is the last of the five agriculture key columns, so only this index serves
            // searches and cascades by product alone. A product delete without it would scan every
            // agriculture row of every run.
            migrationBuilder.CreateIndex(
                name: "IX_AgricultureAndLandOutputData_ProductId",
                table: "AgricultureAndLandOutputData",
                column: "ProductId");

            // RegionId is the second key column. A query for RegionId 12 across all runs cannot
            // seek the key index, which is ordered by RunId first, so it uses this index instead.
            migrationBuilder.CreateIndex(
                name: "IX_AgricultureAndLandOutputData_RegionId",
                table: "AgricultureAndLandOutputData",
                column: "RegionId");

            // YearId sits third in the key, so year-only filters and year deletes use this index
            // rather than walking the key index run by run.
            migrationBuilder.CreateIndex(
                name: "IX_AgricultureAndLandOutputData_YearId",
                table: "AgricultureAndLandOutputData",
                column: "YearId");

            // Energy gets indexes on RegionId and YearId but none on RunId, which already leads
            // its primary key.
            migrationBuilder.CreateIndex(
                name: "IX_EnergyOutputData_RegionId",
                table: "EnergyOutputData",
                column: "RegionId");

            migrationBuilder.CreateIndex(
                name: "IX_EnergyOutputData_YearId",
                table: "EnergyOutputData",
                column: "YearId");

            // ProductDefinition deletes that cascade into the food table use this index to find
            // the affected rows.
            migrationBuilder.CreateIndex(
                name: "IX_FoodProcessingOutputData_ProductId",
                table: "FoodProcessingOutputData",
                column: "ProductId");

            migrationBuilder.CreateIndex(
                name: "IX_FoodProcessingOutputData_RegionId",
                table: "FoodProcessingOutputData",
                column: "RegionId");

            migrationBuilder.CreateIndex(
                name: "IX_FoodProcessingOutputData_YearId",
                table: "FoodProcessingOutputData",
                column: "YearId");

            // Health indexes follow the energy pattern: region and year only, with RunId covered
            // by the key.
            migrationBuilder.CreateIndex(
                name: "IX_HealthOutputData_RegionId",
                table: "HealthOutputData",
                column: "RegionId");

            migrationBuilder.CreateIndex(
                name: "IX_HealthOutputData_YearId",
                table: "HealthOutputData",
                column: "YearId");

            // IndustryOutput has no industry column, so only its region and year links are
            // indexed.
            migrationBuilder.CreateIndex(
                name: "IX_IndustryOutput_RegionId",
                table: "IndustryOutput",
                column: "RegionId");

            migrationBuilder.CreateIndex(
                name: "IX_IndustryOutput_YearId",
                table: "IndustryOutput",
                column: "YearId");

            // IndustriesId is the last key column of IndustryOutputData, so industry deletes and
            // joins to IndustryDefinition go through this index.
            migrationBuilder.CreateIndex(
                name: "IX_IndustryOutputData_IndustriesId",
                table: "IndustryOutputData",
                column: "IndustriesId");

            migrationBuilder.CreateIndex(
                name: "IX_IndustryOutputData_RegionId",
                table: "IndustryOutputData",
                column: "RegionId");

            migrationBuilder.CreateIndex(
                name: "IX_IndustryOutputData_YearId",
                table: "IndustryOutputData",
                column: "YearId");

            // NCS rows get the same region and year indexes. NCSState and Name are not indexed, so
            // filtering on them scans the table unless RunId narrows the search first.
            migrationBuilder.CreateIndex(
                name: "IX_NCSInputOutputData_RegionId",
                table: "NCSInputOutputData",
                column: "RegionId");

            migrationBuilder.CreateIndex(
                name: "IX_NCSInputOutputData_YearId",
                table: "NCSInputOutputData",
                column: "YearId");

            // A single index covers all three link columns in foreign-key order, which matches the
            // composite lookup made when a referenced industry output row is deleted.
            migrationBuilder.CreateIndex(
                name: "IX_NitrousOxideManagementOutputData_IndustryOutputsRegionId_IndustryOutputsYearId_IndustryOutputsIndustriesId",
                table: "NitrousOxideManagementOutputData",
                columns: new[] { "IndustryOutputsRegionId", "IndustryOutputsYearId", "IndustryOutputsIndustriesId" });

            // Temperature region index; a query for one region across all runs and years uses it.
            migrationBuilder.CreateIndex(
                name: "IX_OutputTemperature_RegionId",
                table: "OutputTemperature",
                column: "RegionId");

            migrationBuilder.CreateIndex(
                name: "IX_OutputTemperature_YearId",
                table: "OutputTemperature",
                column: "YearId");

            // Index on PopulationGroupsId, the fourth key column, which the cascade from
            // PopulationGroupDefinition needs to find its rows.
            migrationBuilder.CreateIndex(
                name: "IX_PopulationGroupOutputData_PopulationGroupsId",
                table: "PopulationGroupOutputData",
                column: "PopulationGroupsId");

            migrationBuilder.CreateIndex(
                name: "IX_PopulationGroupOutputData_RegionId",
                table: "PopulationGroupOutputData",
                column: "RegionId");

            migrationBuilder.CreateIndex(
                name: "IX_PopulationGroupOutputData_YearId",
                table: "PopulationGroupOutputData",
                column: "YearId");

            // The transport region and year indexes close the list. A new output table with
            // definition links would need its own entries here to get the same index support on
            // deletes and joins.
            migrationBuilder.CreateIndex(
                name: "IX_TransportationOutputData_RegionId",
                table: "TransportationOutputData",
                column: "RegionId");

            migrationBuilder.CreateIndex(
                name: "IX_TransportationOutputData_YearId",
                table: "TransportationOutputData",
                column: "YearId");
        }

        /// <summary>
        /// This snapshot is the model Entity Framework compares against when it builds the next
        /// migration. Changing it alters what later migrations think already exists, without
        /// touching the database.
        /// </summary>
        protected override void BuildTargetModel(ModelBuilder modelBuilder)
        {
            // The annotation records the Entity Framework Core tooling that produced this
            // snapshot; it does not change the schema that Up creates.
            modelBuilder
                .HasAnnotation("ProductVersion", "2.2.2-servicing-10034");

            // Entities are named by their full CLR type name as a string, so renaming or moving a
            // class changes the name the snapshot refers to.
            modelBuilder.Entity("IFsModule.BaseObjects.AgricultureAndLandUserInput", b =>
                {
                    // ValueGeneratedOnAdd on a string key only tells Entity Framework that a value
                    // may be generated on insert. The Up step creates no default for this column,
                    // so callers must still supply Name.
                    b.Property<string>("Name")
                        .ValueGeneratedOnAdd();

                    // Properties of this entity are listed alphabetically after the key; the order
                    // of columns in the table comes from Up, not from this list.
                    b.Property<string>("Numorandum");

                    // Type is a required int, so an unset value reaches the database as 0.
                    b.Property<int>("Type");

                    b.Property<string>("Unit");

                    b.Property<double>("Value");

                    // Name is the only key property, matching the single-column primary key
                    // created in Up.
                    b.HasKey("Name");

                    b.ToTable("AgricultureAndLandUserInput");
                });

            // Settings entity; only Key is required, while Comment and Value stay nullable strings
            // as in Up.
            modelBuilder.Entity("IFsModule.BaseObjects.ConfigurationValue", b =>
                {
                    // With ValueGeneratedOnAdd on the key, Entity Framework's Update and Attach
                    // treat an entity whose Key is null as new and one whose Key is set as already
                    // existing.
                    b.Property<string>("Key")
                        .ValueGeneratedOnAdd();

                    b.Property<string>("Comment");

                    b.Property<string>("Value");

                    b.HasKey("Key");

                    b.ToTable("ConfigurationValue");
                });

            // Composite key of two 20-character names, matching the key created in Up.
            modelBuilder.Entity("IFsModule.BaseObjects.InputForCalculator", b =>
                {
                    // Neither name carries ValueGeneratedOnAdd, so Entity Framework treats these
                    // keys as supplied by the caller and does not fill them in on insert.
                    b.Property<string>("CalculatorName")
                        .HasMaxLength(20);

                    b.Property<string>("ParameterName")
                        .HasMaxLength(20);

                    b.Property<double>("Default");

                    // A bool in an INTEGER column; the SQLite provider writes it as 0 or 1 and
                    // reads those values back.
                    b.Property<bool>("StorableInScenario");

                    b.Property<int>("Type")
                        .HasMaxLength(20);

                    b.Property<string>("Unit")
                        .HasMaxLength(20);

                    b.Property<double>("Value");

                    // Key order is calculator first, so the key index serves a lookup of all
                    // parameters that belong to one calculator.
                    b.HasKey("CalculatorName", "ParameterName");

                    b.ToTable("InputForCalculator");
                });

            // Log entity whose only generated value is its Id.
            modelBuilder.Entity("IFsModule.BaseObjects.Iterations", b =>
                {
                    // Marks Id as generated by SQLite AUTOINCREMENT, so inserts must leave it
                    // unset and read it back afterwards.
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasAnnotation("Sqlite:Autoincrement", true);

                    b.Property<int>("AgricultureSolverIterations");

                    b.Property<int>("Count");

                    b.Property<int>("FoodSolverIterations");

                    b.Property<int>("IndustrySolverIterations");

                    // Path is the only nullable property here; the year and the three solver
                    // counts are required ints.
                    b.Property<string>("Path");

                    b.Property<int>("Year");

                    b.HasKey("Id");

                    b.ToTable("Iterations");
                });

            // Same input shape as AgricultureAndLandUserInput, mapped to its own table.
            modelBuilder.Entity("IFsModule.BaseObjects.ModelUserInput", b =>
                {
                    b.Property<string>("Name")
                        .ValueGeneratedOnAdd();

                    b.Property<string>("Numorandum");

                    b.Property<int>("Type");

                    b.Property<string>("Unit");

                    b.Property<double>("Value");

                    b.HasKey("Name");

                    b.ToTable("ModelUserInput");
                });

            // Suitability entity with a generated Id; CountryCode and NCS are optional strings and
            // Suitability a required double.
            modelBuilder.Entity("IFsModule.BaseObjects.NcsLandSuitability", b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasAnnotation("Sqlite:Autoincrement", true);

                    b.Property<string>("CountryCode");

                    b.Property<string>("NCS");

                    b.Property<double>("Suitability");

                    b.HasKey("Id");

                    b.ToTable("NcsLandSuitability");
                });

            // The definition entities that follow are described the same way: a generated Id,
            // optional Code and Label, and nullable Numeric and Parent.
            modelBuilder.Entity("IFsModule.BaseObjects.PopulationGroupDefinition", b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasAnnotation("Sqlite:Autoincrement", true);

                    b.Property<string>("Code");

                    b.Property<string>("Label");

                    b.Property<int?>("Numeric");

                    // Parent is int? with no relationship declared for it, so the model has no
                    // navigation from a definition to its parent and the hierarchy is left to the
                    // reading code.
                    b.Property<int?>("Parent");

                    b.HasKey("Id");

                    b.ToTable("PopulationGroupDefinition");
                });

            modelBuilder.Entity("IFsModule.BaseObjects.ProductDefinition", b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasAnnotation("Sqlite:Autoincrement", true);

                    b.Property<string>("Code");

                    b.Property<string>("Label");

                    b.Property<int?>("Numeric");

                    b.Property<int?>("Parent");

                    b.HasKey("Id");

                    b.ToTable("ProductDefinition");
                });

            modelBuilder.Entity("IFsModule.BaseObjects.PublicHealthSectorUserInput", b =>
                {
                    b.Property<string>("Name")
                        .ValueGeneratedOnAdd();

                    b.Property<string>("Numorandum");

                    b.Property<int>("Type");

                    b.Property<string>("Unit");

                    b.Property<double>("Value");

                    b.HasKey("Name");

                    b.ToTable("PublicHealthSectorUserInput");
                });

            // RegionDefinition is the principal of each Region navigation declared in the
            // relationship pass below.
            modelBuilder.Entity("IFsModule.BaseObjects.RegionDefinition", b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasAnnotation("Sqlite:Autoincrement", true);

                    b.Property<string>("Code");

                    b.Property<string>("Label");

                    b.Property<int?>("Numeric");

                    b.Property<int?>("Parent");

                    b.HasKey("Id");

                    b.ToTable("RegionDefinition");
                });

            // RunLog is the principal of the RunLog navigation declared for each output entity in
            // the relationship pass.
            modelBuilder.Entity("IFsModule.BaseObjects.RunLog", b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasAnnotation("Sqlite:Autoincrement", true);

                    // A non-nullable DateTime, so a run saved without setting it is written as
                    // DateTime.MinValue.
                    b.Property<DateTime>("RunTimestamp");

                    b.Property<string>("Version");

                    b.HasKey("Id");

                    b.ToTable("RunLog");
                });

            // YearDefinition is the principal of each Year navigation declared later.
            modelBuilder.Entity("IFsModule.BaseObjects.YearDefinition", b =>
                {
                    b.Property<int>("Id")
                        .ValueGeneratedOnAdd()
                        .HasAnnotation("Sqlite:Autoincrement", true);

                    b.Property<string>("Code");

                    b.Property<string>("Label");

                    b.Property<int?>("Numeric");

                    b.Property<int?>("Parent");

                    b.HasKey("Id");

                    b.ToTable("YearDefinition");
                });

            // Key columns are listed first, followed by value and unit pairs. The HasKey and
            // HasIndex calls repeat the key and indexes created in Up.
            modelBuilder.Entity("IFsModule.Energy.EnergyOutputData", b =>
                {
                    // None of the key properties is marked ValueGeneratedOnAdd, so the caller
                    // supplies run, region and year for every energy row before it is saved.
                    b.Property<int>("RunId");

                    b.Property<int>("RegionId");

                    b.Property<int>("YearId");

                    b.Property<double?>("CostCapitalAdditions");

                    b.Property<string>("CostCapitalAdditionsUnit");

                    b.Property<double?>("CostCapitalTotal");

                    b.Property<string>("CostCapitalTotalUnit");

                    b.Property<double?>("CostCumulativeDiffFromRef");

                    b.Property<string>("CostCumulativeDiffFromRefUnit");

                    b.Property<double?>("CostOAMTotal");

                    b.Property<string>("CostOAMTotalUnit");

                    b.Property<double?>("Demand");

                    b.Property<string>("DemandUnit");

                    b.Property<double?>("DirectEmissions");

                    b.Property<string>("DirectEmissionsUnit");

                    b.Property<double?>("ExportedRenewablesGWh");

                    b.Property<string>("ExportedRenewablesGWhUnit");

                    b.Property<double?>("ExportedRenewablesMW");

                    b.Property<string>("ExportedRenewablesMWUnit");

                    b.Property<double?>("ExportedUsedResourceCO2");

                    b.Property<string>("ExportedUsedResourceCO2Unit");

                    b.Property<double?>("ExportsTotal");

                    b.Property<string>("ExportsTotalUnit");

                    b.Property<double?>("GHGCumulativeDiffFromRef");

                    b.Property<string>("GHGCumulativeDiffFromRefUnit");

                    b.Property<double?>("GHGEmissions");

                    b.Property<string>("GHGEmissionsUnit");

                    b.Property<double?>("ImportsTotal");

                    b.Property<string>("ImportsTotalUnit");

                    b.Property<double?>("Supply");

                    b.Property<string>("SupplyUnit");

                    // HasKey repeats the three-column primary key from Up; a change in this order
                    // would show up as a key change in the next migration.
                    b.HasKey("RunId", "RegionId", "YearId");

                    b.HasIndex("RegionId");

                    b.HasIndex("YearId");

                    b.ToTable("EnergyOutputData");
                });

            // The food entity adds ProductId to the key, giving the same four-part key as Up.
            modelBuilder.Entity("IFsModule.FoodConsumption.FoodProcessingOutputData", b =>
                {
                    b.Property<int>("RunId");

                    b.Property<int>("RegionId");

                    b.Property<int>("YearId");

                    // ProductId is a key part and, like RunId, RegionId and YearId, is set by the
                    // caller.
                    b.Property<int>("ProductId");

                    b.Property<double?>("CostIncurredByRegulation");

                    b.Property<string>("CostIncurredByRegulationUnit");

                    b.Property<double?>("FutureDemand");

                    b.Property<double?>("FutureDemandCalories");

                    b.Property<string>("FutureDemandCaloriesUnit");

                    b.Property<string>("FutureDemandUnit");

                    b.Property<double?>("GHGCumulativeDiffFromRef");

                    b.Property<string>("GHGCumulativeDiffFromRefUnit");

                    b.Property<double?>("GHGEmissions");

                    b.Property<string>("GHGEmissionsUnit");

                    b.Property<double?>("Price");

                    b.Property<string>("PriceUnit");

                    b.Property<double?>("PopulationPlanningOutputPopulation");

                    b.Property<string>("PopulationPlanningOutputPopulationUnit");

                    b.Property<double?>("Supply");

                    b.Property<double?>("SupplyCalories");

                    b.Property<string>("SupplyCaloriesUnit");

                    b.Property<double?>("SupplyMetRatio");

                    b.Property<string>("SupplyMetRatioUnit");

                    b.Property<string>("SupplyUnit");

                    b.Property<double?>("TotalCostIncurredByRegulation");

                    b.Property<string>("TotalCostIncurredByRegulationUnit");

                    b.HasKey("RunId", "RegionId", "YearId", "ProductId");

                    b.HasIndex("ProductId");

                    b.HasIndex("RegionId");

                    b.HasIndex("YearId");

                    b.ToTable("FoodProcessingOutputData");
                });

            // Health entity: three key ints followed by pairs of a nullable double and its unit
            // string.
            modelBuilder.Entity("IFsModule.Health.HealthOutputData", b =>
                {
                    b.Property<int>("RunId");

                    b.Property<int>("RegionId");

                    b.Property<int>("YearId");

                    b.Property<double?>("HealthCostSavedAndFoodSpoilage");

                    b.Property<string>("HealthCostSavedAndFoodSpoilageUnit");

                    b.Property<double?>("HealthCostSavedFromDiet");

                    b.Property<string>("HealthCostSavedFromDietUnit");

                    b.Property<double?>("HealthCostSavedFromVSL");

                    b.Property<string>("HealthCostSavedFromVSLUnit");

                    b.Property<double?>("PMEmissions");

                    b.Property<string>("PMEmissionsUnit");

                    b.Property<double?>("Population");

                    b.Property<string>("PopulationUnit");

                    b.Property<double?>("TotalAccidentsAbatementCost");

                    b.Property<string>("TotalAccidentsAbatementCostUnit");

                    b.Property<double?>("TotalCumulativeCostSavedAndFoodSpoilage");

                    b.Property<string>("TotalCumulativeCostSavedAndFoodSpoilageUnit");

                    b.Property<double?>("TotalFoodSpoilageSaved");

                    b.Property<string>("TotalFoodSpoilageSavedUnit");

                    b.Property<double?>("TotalHealthCostSavedFromDiet");

                    b.Property<string>("TotalHealthCostSavedFromDietUnit");

                    b.Property<double?>("TotalHealthCostSavedFromVSL");

                    b.Property<string>("TotalHealthCostSavedFromVSLUnit");

                    b.Property<double?>("TotalPMAbatementCost");

                    b.Property<string>("TotalPMAbatementCostUnit");

                    b.Property<double?>("TotalWaterSanitationAbatementCost");

                    b.Property<string>("TotalWaterSanitationAbatementCostUnit");

                    b.Property<double?>("WorkingAgePopulation");

                    b.Property<string>("WorkingAgePopulationUnit");

                    b.HasKey("RunId", "RegionId", "YearId");

                    b.HasIndex("RegionId");

                    b.HasIndex("YearId");

                    b.ToTable("HealthOutputData");
                });

            // IndustryOutput declares no navigation properties; its three relationships are given
            // later without names.
            modelBuilder.Entity("IFsModule.Industry.IndustryOutput", b =>
                {
                    b.Property<int>("RunId");

                    b.Property<int>("RegionId");

                    b.Property<int>("YearId");

                    b.Property<double?>("ExportedAccidentCostsForOtherRegions");

                    b.Property<string>("ExportedAccidentCostsForOtherRegionsUnit");

                    b.HasKey("RunId", "RegionId", "YearId");

                    b.HasIndex("RegionId");

                    b.HasIndex("YearId");

                    b.ToTable("IndustryOutput");
                });

            // IndustryOutputData is also the principal of the composite link from the
            // nitrous-oxide entity, which targets its four key properties.
            modelBuilder.Entity("IFsModule.Industry.IndustryOutputData", b =>
                {
                    b.Property<int>("RunId");

                    b.Property<int>("RegionId");

                    b.Property<int>("YearId");

                    b.Property<int>("IndustriesId");

                    b.Property<double?>("AccidentCost");

                    b.Property<string>("AccidentCostInflatedUnit");

                    b.Property<string>("AccidentCostUnit");

                    b.Property<double?>("AccidentsCostInflated");

                    b.Property<double?>("BaselineAccidentCost");

                    b.Property<string>("BaselineAccidentCostInflUnit");

                    b.Property<string>("BaselineAccidentCostUnit");

                    b.Property<double?>("BaselineProductivityLossAccidentCostInfl");

                    b.Property<string>("BaselineProductivityLossAccidentCostInflUnit");

                    b.Property<double?>("BaselineAccidentCostInflated");

                    b.Property<double?>("BaselineInjuries");

                    b.Property<double?>("BaselinePresenteeismAfterRecovery");

                    b.Property<double?>("Capital");

                    b.Property<double?>("CumulativeAbatementCostsRelative");

                    b.Property<string>("CumulativeAbatementCostsRelativeUnit");

                    b.Property<string>("CapitalUnit");

                    b.Property<double?>("CapitalSubstituted");

                    b.Property<string>("CapitalSubstitutedUnit");

                    b.Property<double?>("Exports");

                    b.Property<string>("ExportsUnit");

                    b.Property<double?>("FinalDemand");

                    b.Property<string>("FinalDemandUnit");

                    b.Property<double?>("IntermediateDemand");

                    b.Property<string>("IntermediateDemandUnit");

                    b.Property<double?>("ProductivityLossAccidentCostInflated");

                    b.Property<string>("ProductivityLossAccidentCostInflatedUnit");

                    b.Property<double?>("TotalAccidentCost");

                    b.Property<double?>("TotalOutput");

                    b.Property<string>("TotalOutputUnit");

                    b.Property<double?>("TotalProductivityLossAccidentCost");

                    b.Property<double?>("ValueAdded");

                    b.Property<string>("ValueAddedUnit");

                    b.Property<double?>("WorkerCapitalAccident");

                    b.Property<string>("WorkerCapitalAccidentUnit");

                    b.Property<double?>("WorkerCapitalSubstituted");

                    b.Property<string>("WorkerCapitalSubstitutedUnit");

                    // This four-property key is the principal key that the nitrous-oxide link
                    // targets, in the same RunId, RegionId, YearId, IndustriesId order as the
                    // principal columns in Up.
                    b.HasKey("RunId", "RegionId", "YearId", "IndustriesId");

                    b.HasIndex("RegionId");

                    b.HasIndex("YearId");

                    b.HasIndex("IndustriesId");

                    b.ToTable("IndustryOutputData");
                });

            // NCS entity; Value is a required double as in Up, while NCSState is int?.
            modelBuilder.Entity("IFsModule.NaturalClimateSolutions.NCSInputOutputData", b =>
                {
                    b.Property<int>("RunId");

                    b.Property<int>("RegionId");

                    b.Property<int>("YearId");

                    b.Property<string>("Description");

                    b.Property<string>("Name");

                    b.Property<int?>("NCSState");

                    b.Property<string>("Unit");

                    b.Property<double>("Value");

                    b.HasKey("RunId", "RegionId", "YearId");

                    b.HasIndex("RegionId");

                    b.HasIndex("YearId");

                    b.ToTable("NCSInputOutputData");
                });

            // Nitrous-oxide entity with a four-part key and a separate three-property link to
            // IndustryOutputData.
            modelBuilder.Entity("IFsModule.PollutionManagement.NitrousOxideManagementOutputData", b =>
                {
                    b.Property<int>("RunId");

                    b.Property<int>("RegionId");

                    b.Property<int>("YearId");

                    b.Property<int>("IndustriesId");

                    b.Property<double?>("CapitalSubstitution");

                    b.Property<string>("CapitalSubstitutionUnit");

                    b.Property<double?>("CumulativeAbatementCostsRelative");

                    b.Property<string>("CumulativeAbatementCostsRelativeUnit");

                    b.Property<double?>("Pollution");

                    b.Property<string>("PollutionUnit");

                    b.Property<double?>("TotalAbatementCosts");

                    b.Property<string>("TotalAbatementCostsUnit");

                    b.Property<double?>("TotalOutput");

                    b.Property<string>("TotalOutputUnit");

                    // The three IndustryOutputs properties are int? and, together with RunId, form
                    // the link to an industry output row; a row with any of them null references
                    // no industry output row.
                    b.Property<int?>("IndustryOutputsRegionId");

                    b.Property<int?>("IndustryOutputsYearId");

                    b.Property<int?>("IndustryOutputsIndustriesId");

                    // The key uses the plain RegionId, YearId and IndustriesId, which are
                    // independent of the link properties above.
                    b.HasKey("RunId", "RegionId", "YearId", "IndustriesId");

                    b.HasIndex("IndustryOutputsRegionId", "IndustryOutputsYearId", "IndustryOutputsIndustriesId");

                    b.ToTable("NitrousOxideManagementOutputData");
                });

            modelBuilder.Entity("IFsModule.Temperature.OutputTemperature", b =>
                {
                    b.Property<int>("RunId");

                    b.Property<int>("RegionId");

                    b.Property<int>("YearId");

                    b.Property<double?>("Temperature");

                    b.Property<double?>("TemperatureBasecaseLag");

                    b.Property<string>("TemperatureBasecaseLagUnit");

                    b.Property<string>("TemperatureUnit");

                    b.HasKey("RunId", "RegionId", "YearId");

                    b.HasIndex("RegionId");

                    b.HasIndex("YearId");

                    b.ToTable("OutputTemperature");
                });

            // The population group entity's name sits under the Transportation namespace, and its
            // key adds PopulationGroupsId to run, region and year.
            modelBuilder.Entity("IFsModule.Transportation.PopulationGroupOutputData", b =>
                {
                    b.Property<int>("RunId");

                    b.Property<int>("RegionId");

                    b.Property<int>("YearId");

                    b.Property<int>("PopulationGroupsId");

                    b.Property<double?>("AgePop");

                    b.Property<string>("AgePopUnit");

                    b.Property<double?>("BaselineAgePop");

                    b.Property<string>("BaselineAgePopUnit");

                    b.Property<double?>("BaselineCaloriesPerCapLAEPIntake");

                    b.Property<string>("BaselineCaloriesPerCapLAEPIntakeUnit");

                    b.Property<double?>("BaselineDeathAccidentGrimReaperCost");

                    b.Property<string>("BaselineDeathAccidentGrimReaperCostNonActualized");

                    b.Property<string>("BaselineDeathAccidentGrimReaperCostNonActualizedUnit");

                    b.Property<string>("BaselineDeathAccidentGrimReaperCostUnit");

                    b.Property<double?>("BaselineDeathAccidentGrimReaperRegulation");

                    b.Property<string>("BaselineDeathAccidentGrimReaperRegulationNonActualized");

                    b.Property<string>("BaselineDeathAccidentGrimReaperRegulationNonActualizedUnit");

                    b.Property<string>("BaselineDeathAccidentGrimReaperRegulationUnit");

                    b.Property<double?>("BaselineIFsPopulationAccidentalDeaths");

                    b.Property<string>("BaselineIFsPopulationAccidentalDeathsFromIndustryRegulation");

                    b.Property<string>("BaselineIFsPopulationAccidentalDeathsFromIndustryRegulationUnit");

                    b.Property<string>("BaselineIFsPopulationAccidentalDeathsUnit");

                    b.Property<double?>("BaselineRegulationDeltaAccidentDeathsNonActualized");

                    b.Property<string>("BaselineRegulationDeltaAccidentDeathsNonActualizedUnit");

                    b.Property<double?>("CaloricIntake");

                    b.Property<double?>("CaloricIntakeAbateCostRelative");

                    b.Property<string>("CaloricIntakeAbateCostRelativeUnit");

                    b.Property<string>("CaloricIntakeUnit");

                    b.Property<double?>("CostSaving");

                    b.Property<string>("CostSavingUnit");

                    b.Property<double?>("DailyCaloriesLAEP");

                    b.Property<string>("DailyCaloriesLAEPUnit");

                    b.Property<double?>("DeathAccidentGrimReaperCost");

                    b.Property<double?>("DeathAccidentGrimReaperCostNonActualized");

                    b.Property<string>("DeathAccidentGrimReaperCostNonActualizedUnit");

                    b.Property<string>("DeathAccidentGrimReaperCostUnit");

                    b.Property<double?>("DeathAccidentGrimReaperRegulationCost");

                    b.Property<double?>("DeathAccidentGrimReaperRegulationCostNonActualized");

                    b.Property<string>("DeathAccidentGrimReaperRegulationCostNonActualizedUnit");

                    b.Property<string>("DeathAccidentGrimReaperRegulationCostUnit");

                    b.Property<double?>("Education");

                    b.Property<double?>("EducationCost");

                    b.Property<string>("EducationCostUnit");

                    b.Property<string>("EducationUnit");

                    b.Property<double?>("FoodNotSpoiled");

                    b.Property<double?>("FoodNotSpoiledCosts");

                    b.Property<string>("FoodNotSpoiledCostsUnit");

                    b.Property<string>("FoodNotSpoiledUnit");

                    b.Property<double?>("IFsPopulationAccidentalDeaths");

                    b.Property<double?>("IFsPopulationAccidentalDeathsFromIndustryRegulation");

                    b.Property<string>("IFsPopulationAccidentalDeathsFromIndustryRegulationUnit");

                    b.Property<string>("IFsPopulationAccidentalDeathsUnit");

                    b.Property<double?>("IncomeLowerCI");

                    b.Property<string>("IncomeLowerCIUnit");

                    b.Property<double?>("LAElderly");

                    b.Property<string>("LAElderlyUnit");

                    b.Property<double?>("LANotElderly");

                    b.Property<string>("LANotElderlyUnit");

                    b.Property<double?>("LAEPPerCapita");

                    b.Property<double?>("LAEPPerCapitaDollar");

                    b.Property<string>("LAEPPerCapitaDollarUnit");

                    b.Property<string>("LAEPPerCapitaUnit");

                    b.Property<double?>("LifeExpectancyHealthSpending");

                    b.Property<string>("LifeExpectancyHealthSpendingUnit");

                    b.Property<double?>("SytelorRetireeSSN");

                    b.Property<double?>("SytelorRetireeSSNDollar");

                    b.Property<string>("SytelorRetireeSSNDollarUnit");

                    b.Property<string>("SytelorRetireeSSNUnit");

                    b.Property<double?>("SavingsElderlyCareExpenses");

                    b.Property<string>("SavingsElderlyCareExpensesUnit");

                    b.Property<double?>("UnemployedLAEP");

                    b.Property<double?>("UnemployedLAEPPerCapita");

                    b.Property<string>("UnemployedLAEPPerCapitaUnit");

                    b.Property<string>("UnemployedLAEPUnit");

                    b.Property<double?>("UnemployedValue");

                    b.Property<string>("UnemployedValueUnit");

                    b.Property<double?>("BaselineIFsPopulationAccidentalDeathsFromIndustryRegulation");

                    b.Property<double?>("BaselineRegulationDeltaAccidentDeathsNonActualized");

                    b.Property<string>("BaselineRegulationDeltaAccidentDeathsNonActualizedUnit");

                    b.Property<double?>("BaselineDeathAccidentGrimReaperRegulation");

                    b.Property<string>("BaselineDeathAccidentGrimReaperRegulationNonActualized");

                    b.Property<string>("BaselineDeathAccidentGrimReaperRegulationNonActualizedUnit");

                    b.Property<string>("BaselineDeathAccidentGrimReaperRegulationUnit");

                    b.Property<double?>("HealthSpendingPerCapita");

                    b.Property<double?>("HealthSpendingPerCapitaDollar");

                    b.Property<string>("BaselineIFsPopulationAccidentalDeathsFromIndustryRegulationUnit");

                    b.Property<string>("BaselineIFsPopulationAccidentalDeathsUnit");

                    b.Property<string>("HealthSpendingPerCapitaDollarUnit");

                    b.Property<string>("HealthSpendingPerCapitaUnit");

                    b.Property<double?>("RegulationDeltaAccidentDeathsNonActualized");

                    b.Property<string>("RegulationDeltaAccidentDeathsNonActualizedUnit");

                    // Four-part key in the same order as the primary key in Up.
                    b.HasKey("RunId", "RegionId", "YearId", "PopulationGroupsId");

                    b.HasIndex("PopulationGroupsId");

                    b.HasIndex("RegionId");

                    b.HasIndex("YearId");

                    b.ToTable("PopulationGroupOutputData");
                });

            modelBuilder.Entity("IFsModule.Transportation.TransportationOutputData", b =>
                {
                    b.Property<int>("RunId");

                    b.Property<int>("RegionId");

                    b.Property<int>("YearId");

                    b.Property<double?>("TransportationAccidentAccidents");

                    b.Property<string>("TransportationAccidentAccidentsUnit");

                    b.Property<double?>("TransportationAccidentDeaths");

                    b.Property<string>("TransportationAccidentDeathsUnit");

                    b.Property<double?>("TransportationAccidentDeathsPerCapita");

                    b.Property<string>("TransportationAccidentDeathsPerCapitaUnit");

                    b.Property<double?>("TransportationCostAccidental");

                    b.Property<string>("TransportationCostAccidentalUnit");

                    b.Property<double?>("TransportationCostEnergy");

                    b.Property<string>("TransportationCostEnergyUnit");

                    b.Property<double?>("TransportationCostEnergyPerCapita");

                    b.Property<string>("TransportationCostEnergyPerCapitaUnit");

                    b.Property<double?>("TransportationCostFleetMaintenance");

                    b.Property<string>("TransportationCostFleetMaintenanceUnit");

                    b.Property<double?>("TransportationCostFleetMaintenancePerCapita");

                    b.Property<string>("TransportationCostFleetMaintenancePerCapitaUnit");

                    b.Property<double?>("TransportationCostInfrastructure");

                    b.Property<string>("TransportationCostInfrastructureUnit");

                    b.Property<double?>("TransportationCostInfrastructurePerCapita");

                    b.Property<string>("TransportationCostInfrastructurePerCapitaUnit");

                    b.Property<double?>("TransportationCostMotorized");

                    b.Property<string>("TransportationCostMotorizedUnit");

                    b.Property<double?>("TransportationCostMotorizedPerCapita");

                    b.Property<string>("TransportationCostMotorizedPerCapitaUnit");

                    b.Property<double?>("TransportationCostNonMotorized");

                    b.Property<string>("TransportationCostNonMotorizedUnit");

                    b.Property<double?>("TransportationCostNonMotorizedPerCapita");

                    b.Property<string>("TransportationCostNonMotorizedPerCapitaUnit");

                    b.Property<double?>("TransportationCostTransit");

                    b.Property<string>("TransportationCostTransitUnit");

                    b.Property<double?>("TransportationCostTransitPerCapita");

                    b.Property<string>("TransportationCostTransitPerCapitaUnit");

                    b.Property<double?>("TransportationDistanceFreight");

                    b.Property<string>("TransportationDistanceFreightUnit");

                    b.Property<double?>("TransportationDistanceFreightPerCapita");

                    b.Property<string>("TransportationDistanceFreightPerCapitaUnit");

                    b.Property<double?>("TransportationDistanceMotorized");

                    b.Property<string>("TransportationDistanceMotorizedUnit");

                    b.Property<double?>("TransportationDistanceMotorizedPerCapita");

                    b.Property<string>("TransportationDistanceMotorizedPerCapitaUnit");

                    b.Property<double?>("TransportationDistanceNonMotorized");

                    b.Property<string>("TransportationDistanceNonMotorizedUnit");

                    b.Property<double?>("TransportationDistanceNonMotorizedPerCapita");

                    b.Property<string>("TransportationDistanceNonMotorizedPerCapitaUnit");

                    b.Property<double?>("TransportationDistancePassenger");

                    b.Property<string>("TransportationDistancePassengerUnit");

                    b.Property<double?>("TransportationDistancePassengerPerCapita");

                    b.Property<string>("TransportationDistancePassengerPerCapitaUnit");

                    b.Property<double?>("TransportationDistancePublicTransit");

                    b.Property<string>("TransportationDistancePublicTransitUnit");

                    b.Property<double?>("TransportationDistancePublicTransitPerCapita");

                    b.Property<string>("TransportationDistancePublicTransitPerCapitaUnit");

                    b.HasKey("RunId", "RegionId", "YearId");

                    b.HasIndex("RegionId");

                    b.HasIndex("YearId");

                    b.ToTable("TransportationOutputData");
                });

            modelBuilder.Entity("IFsModule.AgricultureAndLand.AgricultureAndLandOutputData", b =>
                {
                    b.Property<int>("RunId");

                    b.Property<int>("RegionId");

                    b.Property<int>("YearId");

                    b.Property<int>("IndustriesId");

                    b.Property<int>("ProductId");

                    b.Property<double?>("AcreageHarvested");

                    b.Property<string>("AcreageHarvestedUnit");

                    b.Property<double?>("CostIncurredByFertilizer");

                    b.Property<string>("CostIncurredByFertilizerUnit");

                    b.Property<double?>("CostIncurredByRegulation");

                    b.Property<string>("CostIncurredByRegulationUnit");

                    b.Property<double?>("CropCalorieProduction");

                    b.Property<string>("CropCalorieProductionUnit");

                    b.Property<double?>("Emissions");

                    b.Property<string>("EmissionsUnit");

                    b.Property<double?>("EmissionsDelta");

                    b.Property<string>("EmissionsDeltaUnit");

                    b.Property<double?>("NetEmissions");

                    b.Property<string>("NetEmissionsUnit");

                    b.Property<double?>("NetGhgAboveBaseline");

                    b.Property<string>("NetGhgAboveBaselineUnit");

                    b.Property<double?>("TotalCostIncurredByFertilizer");

                    b.Property<string>("TotalCostIncurredByFertilizerUnit");

                    b.Property<double?>("TotalCostIncurredByRegulation");

                    b.Property<string>("TotalCostIncurredByRegulationUnit");

                    b.Property<double?>("YieldPerAcreHarvested");

                    b.Property<string>("YieldPerAcreHarvestedUnit");

                    // Five-part key in the order created in Up, with RunId first so the key index
                    // also serves lookups by run.
                    b.HasKey("RunId", "RegionId", "YearId", "IndustriesId", "ProductId");

                    b.HasIndex("IndustriesId");

                    b.HasIndex("ProductId");

                    b.HasIndex("RegionId");

                    b.HasIndex("YearId");

                    b.ToTable("AgricultureAndLandOutputData");
                });

            // Relationships are declared in a second pass, after every entity exists in the model,
            // so each HasOne can refer to a type that is already defined.
            modelBuilder.Entity("IFsModule.Energy.EnergyOutputData", b =>
                {
                    // WithMany() without an argument means RegionDefinition has no collection of
                    // energy rows; the navigation runs one way, from an output row to its region.
                    b.HasOne("IFsModule.BaseObjects.RegionDefinition", "Region")
                        .WithMany()
                        .HasForeignKey("RegionId")
                        .OnDelete(DeleteBehavior.Cascade);

                    // The RunLog navigation lets a loaded energy row reach its run. Cascade here
                    // also makes Entity Framework delete tracked energy rows when their tracked
                    // run is deleted.
                    b.HasOne("IFsModule.BaseObjects.RunLog", "RunLog")
                        .WithMany()
                        .HasForeignKey("RunId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.YearDefinition", "Year")
                        .WithMany()
                        .HasForeignKey("YearId")
                        .OnDelete(DeleteBehavior.Cascade);
                });

            // Food relationships: four cascading links, one for each part of the key.
            modelBuilder.Entity("IFsModule.FoodConsumption.FoodProcessingOutputData", b =>
                {
                    b.HasOne("IFsModule.BaseObjects.ProductDefinition", "Product")
                        .WithMany()
                        .HasForeignKey("ProductId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.RegionDefinition", "Region")
                        .WithMany()
                        .HasForeignKey("RegionId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.RunLog", "RunLog")
                        .WithMany()
                        .HasForeignKey("RunId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.YearDefinition", "Year")
                        .WithMany()
                        .HasForeignKey("YearId")
                        .OnDelete(DeleteBehavior.Cascade);
                });

            // Health relationships mirror the energy ones: region, run and year, all cascading.
            modelBuilder.Entity("IFsModule.Health.HealthOutputData", b =>
                {
                    b.HasOne("IFsModule.BaseObjects.RegionDefinition", "Region")
                        .WithMany()
                        .HasForeignKey("RegionId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.RunLog", "RunLog")
                        .WithMany()
                        .HasForeignKey("RunId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.YearDefinition", "Year")
                        .WithMany()
                        .HasForeignKey("YearId")
                        .OnDelete(DeleteBehavior.Cascade);
                });

            // These relationships have no navigation name, so the IndustryOutput class has no
            // property for its region, run or year. Only the foreign-key columns link them.
            modelBuilder.Entity("IFsModule.Industry.IndustryOutput", b =>
                {
                    b.HasOne("IFsModule.BaseObjects.RegionDefinition")
                        .WithMany()
                        .HasForeignKey("RegionId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.RunLog")
                        .WithMany()
                        .HasForeignKey("RunId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.YearDefinition")
                        .WithMany()
                        .HasForeignKey("YearId")
                        .OnDelete(DeleteBehavior.Cascade);
                });

            modelBuilder.Entity("IFsModule.Industry.IndustryOutputData", b =>
                {
                    // Industry navigation from an industry output row to its IndustryDefinition;
                    // no collection is declared on the industry side.
                    b.HasOne("IFsModule.BaseObjects.IndustryDefinition", "Industry")
                        .WithMany()
                        .HasForeignKey("IndustriesId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.RegionDefinition", "Region")
                        .WithMany()
                        .HasForeignKey("RegionId")
                        .OnDelete(DeleteBehavior.Cascade);

                    // Cascade from RunLog; when the run also has nitrous-oxide rows, the Restrict
                    // link on those rows decides whether the delete can go ahead.
                    b.HasOne("IFsModule.BaseObjects.RunLog", "RunLog")
                        .WithMany()
                        .HasForeignKey("RunId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.YearDefinition", "Year")
                        .WithMany()
                        .HasForeignKey("YearId")
                        .OnDelete(DeleteBehavior.Cascade);
                });

            modelBuilder.Entity("IFsModule.NaturalClimateSolutions.NCSInputOutputData", b =>
                {
                    b.HasOne("IFsModule.BaseObjects.RegionDefinition", "Region")
                        .WithMany()
                        .HasForeignKey("RegionId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.RunLog", "RunLog")
                        .WithMany()
                        .HasForeignKey("RunId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.YearDefinition", "Year")
                        .WithMany()
                        .HasForeignKey("YearId")
                        .OnDelete(DeleteBehavior.Cascade);
                });

            // Restrict here matches the Up step. Cascade deletes from a run never reach these
            // rows, so they must be removed before their run is deleted.
            modelBuilder.Entity("IFsModule.PollutionManagement.NitrousOxideManagementOutputData", b =>
                {
                    b.HasOne("IFsModule.BaseObjects.RunLog", "RunLog")
                        .WithMany()
                        .HasForeignKey("RunId")
                        .OnDelete(DeleteBehavior.Restrict);

                    // No OnDelete is given for this link. Entity Framework then picks the delete
                    // behavior from whether the foreign key is required, and these three columns
                    // are nullable.
                    b.HasOne("IFsModule.Industry.IndustryOutputData")
                        .WithMany()
                        .HasForeignKey("IndustryOutputsRegionId", "IndustryOutputsYearId", "IndustryOutputsIndustriesId");
                });

            modelBuilder.Entity("IFsModule.Temperature.OutputTemperature", b =>
                {
                    b.HasOne("IFsModule.BaseObjects.RegionDefinition", "Region")
                        .WithMany()
                        .HasForeignKey("RegionId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.RunLog", "RunLog")
                        .WithMany()
                        .HasForeignKey("RunId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.YearDefinition", "Year")
                        .WithMany()
                        .HasForeignKey("YearId")
                        .OnDelete(DeleteBehavior.Cascade);
                });

            // Population group relationships add a PopulationGroups navigation to
            // PopulationGroupDefinition, cascading like the region, run and year links.
            modelBuilder.Entity("IFsModule.Transportation.PopulationGroupOutputData", b =>
                {
                    b.HasOne("IFsModule.BaseObjects.PopulationGroupDefinition", "PopulationGroups")
                        .WithMany()
                        .HasForeignKey("PopulationGroupsId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.RegionDefinition", "Region")
                        .WithMany()
                        .HasForeignKey("RegionId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.RunLog", "RunLog")
                        .WithMany()
                        .HasForeignKey("RunId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.YearDefinition", "Year")
                        .WithMany()
                        .HasForeignKey("YearId")
                        .OnDelete(DeleteBehavior.Cascade);
                });

            // Transport relationships: the same three cascading links as the temperature entity.
            modelBuilder.Entity("IFsModule.Transportation.TransportationOutputData", b =>
                {
                    b.HasOne("IFsModule.BaseObjects.RegionDefinition", "Region")
                        .WithMany()
                        .HasForeignKey("RegionId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.RunLog", "RunLog")
                        .WithMany()
                        .HasForeignKey("RunId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.YearDefinition", "Year")
                        .WithMany()
                        .HasForeignKey("YearId")
                        .OnDelete(DeleteBehavior.Cascade);
                });

            // Five relationships, one for each key part, all cascading. Deleting any referenced
            // definition or run removes the matching agriculture rows.
            modelBuilder.Entity("IFsModule.AgricultureAndLand.AgricultureAndLandOutputData", b =>
                {
                    // Industry navigation on agriculture rows; IndustryDefinition is principal
                    // both here and for IndustryOutputData.
                    b.HasOne("IFsModule.BaseObjects.IndustryDefinition", "Industry")
                        .WithMany()
                        .HasForeignKey("IndustriesId")
                        .OnDelete(DeleteBehavior.Cascade);

                    // Product navigation; ProductDefinition is principal for food rows as well, so
                    // one product delete reaches both entities.
                    b.HasOne("IFsModule.BaseObjects.ProductDefinition", "Product")
                        .WithMany()
                        .HasForeignKey("ProductId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.RegionDefinition", "Region")
                        .WithMany()
                        .HasForeignKey("RegionId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.RunLog", "RunLog")
                        .WithMany()
                        .HasForeignKey("RunId")
                        .OnDelete(DeleteBehavior.Cascade);

                    b.HasOne("IFsModule.BaseObjects.YearDefinition", "Year")
                        .WithMany()
                        .HasForeignKey("YearId")
                        .OnDelete(DeleteBehavior.Cascade);
                });
#pragma warning restore 612, 618
        }
    }
}
