/*
 * Builds the initial schema for the database behind BasecaseContext. It creates four lookup tables
 * keyed by a small integer Seq, a set of result tables keyed mostly by Case, Time and Cohort, and
 * seed rows for the cohort and gender lookups. Up lists every CreateTable before any InsertData,
 * and the migration builder runs operations in the order they are listed, so each seed row finds
 * its table already created. No foreign keys are declared, so Cohort and Time values in the result
 * tables match the lookup Seq values only by sharing the short type; the database does not check
 * them. Entity Framework records the migration id once applied, so Up runs once per database.
 */
using Microsoft.EntityFrameworkCore.Infrastructure;
using Microsoft.EntityFrameworkCore.Migrations;
using Microsoft.EntityFrameworkCore.Storage.ValueConversion;
using IFs.Data;

namespace IFs.Data.Migrations.Basecase
{
    [DbContext(typeof(BasecaseContext))]
    [Migration("20181219173746_InitialMigration")]
    public partial class InitialMigration : Migration
    {
        /// <summary>
        /// Each CreateTable pairs a columns lambda with a constraints lambda. The columns lambda
        /// builds an anonymous object whose property names become the column names. The constraints
        /// lambda reads those same properties to build the key, so renaming a column in one lambda
        /// without the other stops the file from compiling.
        /// </summary>
        protected override void Up(MigrationBuilder migrationBuilder)
        {
            // Holds cohort labels, one row per Seq. Name is non-nullable, so every seed row below
            // must supply a label. Up seeds Seq 0 through 21 here.
            migrationBuilder.CreateTable(
                name: "dim_cohort",
                columns: table => new
                {
                    Seq = table.Column<short>(nullable: false),
                    Name = table.Column<string>(nullable: false)
                },
                constraints: table =>
                {
                    // This constraint name is what a later migration must pass to DropPrimaryKey
                    // to change the key. The lookup tables use the uppercase PK_ prefix, while the
                    // result tables further down use lowercase pk_.
                    table.PrimaryKey("PK_dim_cohort", x => x.Seq);
                });

            // Same two-column shape as dim_cohort. It is seeded further down with Seq 1 and 2
            // only, so 0 is not a gender key here, even though 0 is a valid cohort key.
            migrationBuilder.CreateTable(
                name: "dim_gender",
                columns: table => new
                {
                    Seq = table.Column<short>(nullable: false),
                    Name = table.Column<string>(nullable: false)
                },
                constraints: table =>
                {
                    // Seq alone is the key, so seeding a second row with Seq 1 or 2 would fail
                    // with a key violation.
                    table.PrimaryKey("PK_dim_gender", x => x.Seq);
                });

            // Same shape as the other lookups. Up inserts no rows here, so the table starts empty,
            // and no other table in this migration has a region column.
            migrationBuilder.CreateTable(
                name: "dim_region",
                columns: table => new
                {
                    Seq = table.Column<short>(nullable: false),
                    Name = table.Column<string>(nullable: false)
                },
                constraints: table =>
                {
                    // Constraint name follows the uppercase PK_ pattern of the other lookup
                    // tables.
                    table.PrimaryKey("PK_dim_region", x => x.Seq);
                });

            // Up also leaves this lookup empty. Any Time value stored in the result tables
            // therefore has no matching label until rows are added here.
            migrationBuilder.CreateTable(
                name: "dim_time",
                columns: table => new
                {
                    Seq = table.Column<short>(nullable: false),
                    Name = table.Column<string>(nullable: false)
                },
                constraints: table =>
                {
                    // Seq is a short, the same type as the Time columns of the result tables.
                    table.PrimaryKey("PK_dim_time", x => x.Seq);
                });

            // Stores one row per Case, Time and Cohort, with the male and female figures side by
            // side in two nullable single-precision float columns rather than one row per gender.
            // A null means no figure for that sex, which is distinct from a stored 0.
            migrationBuilder.CreateTable(
                name: "pop_base_case",
                columns: table => new
                {
                    Case = table.Column<short>(nullable: false),
                    Time = table.Column<short>(nullable: false),
                    Cohort = table.Column<short>(nullable: false),
                    Male = table.Column<float>(nullable: true),
                    Female = table.Column<float>(nullable: true)
                },
                constraints: table =>
                {
                    // The key is the triple (Case, Time, Cohort), so two rows with equal values in
                    // all three are rejected. For example, inserting (1, 5, 4) twice fails, while
                    // (1, 5, 4) and (1, 6, 4) can coexist.
                    table.PrimaryKey("pk_pop_base_case", x => new { x.Case, x.Time, x.Cohort });
                });

            // Uses the same three-part key as pop_base_case, but holds a single nullable Value
            // with no male and female split.
            migrationBuilder.CreateTable(
                name: "fer_base_case",
                columns: table => new
                {
                    Case = table.Column<short>(nullable: false),
                    Time = table.Column<short>(nullable: false),
                    Cohort = table.Column<short>(nullable: false),
                    Value = table.Column<float>(nullable: true)
                },
                constraints: table =>
                {
                    // Because of this key, each Case, Time and Cohort combination has at most one
                    // Value.
                    table.PrimaryKey("pk_fer_base_case", x => new { x.Case, x.Time, x.Cohort });
                });

            // Same shape as pop_base_case: the same composite key and a nullable Male and Female
            // pair.
            migrationBuilder.CreateTable(
                name: "mor_base_case",
                columns: table => new
                {
                    Case = table.Column<short>(nullable: false),
                    Time = table.Column<short>(nullable: false),
                    Cohort = table.Column<short>(nullable: false),
                    Male = table.Column<float>(nullable: true),
                    Female = table.Column<float>(nullable: true)
                },
                constraints: table =>
                {
                    // The key follows the same Case, Time, Cohort pattern with a lowercase pk_
                    // name.
                    table.PrimaryKey("pk_mor_base_case", x => new { x.Case, x.Time, x.Cohort });
                });

            // Holds 24 float columns in male and female pairs across twelve prefixes, from AIDS to
            // road. Unlike the nullable Male and Female of mor_base_case, every one of these is
            // non-nullable, so an insert must give all 24 a number; a missing figure cannot be
            // stored as null.
            migrationBuilder.CreateTable(
                name: "mor_det_base_case",
                columns: table => new
                {
                    Case = table.Column<short>(nullable: false),
                    Time = table.Column<short>(nullable: false),
                    Cohort = table.Column<short>(nullable: false),
                    AIDSmale = table.Column<float>(nullable: false),
                    AIDSfemale = table.Column<float>(nullable: false),
                    haqmale = table.Column<float>(nullable: false),
                    haqfemale = table.Column<float>(nullable: false),
                    malmale = table.Column<float>(nullable: false),
                    malfemale = table.Column<float>(nullable: false),
                    cvdmale = table.Column<float>(nullable: false),
                    cvdfemale = table.Column<float>(nullable: false),
                    cancmale = table.Column<float>(nullable: false),
                    cancfemale = table.Column<float>(nullable: false),
                    lriemale = table.Column<float>(nullable: false),
                    lriefemale = table.Column<float>(nullable: false),
                    choremale = table.Column<float>(nullable: false),
                    chorefemale = table.Column<float>(nullable: false),
                    respmale = table.Column<float>(nullable: false),
                    respfemale = table.Column<float>(nullable: false),
                    digmale = table.Column<float>(nullable: false),
                    digfemale = table.Column<float>(nullable: false),
                    injmale = table.Column<float>(nullable: false),
                    injfemale = table.Column<float>(nullable: false),
                    othmale = table.Column<float>(nullable: false),
                    othfemale = table.Column<float>(nullable: false),
                    roadmale = table.Column<float>(nullable: false),
                    roadfemale = table.Column<float>(nullable: false)
                },
                constraints: table =>
                {
                    // The key matches mor_base_case, so rows in the two tables can be joined on
                    // the same triple.
                    table.PrimaryKey("pk_mor_det_base_case", x => new { x.Case, x.Time, x.Cohort });
                });

            // Holds a long list of non-nullable floats, mostly in pairs where a name ending in
            // plus sits next to the same name without it. A second block repeats many of those
            // pairs with a 2 suffix. asthma adds M, F and 15 variants, and a few columns such as
            // mali, malni, malweq, maluwo, poppyearsM and poppyearsF stand alone. Every column
            // must be filled on insert.
            migrationBuilder.CreateTable(
                name: "morb_det_base_case",
                columns: table => new
                {
                    Case = table.Column<short>(nullable: false),
                    Time = table.Column<short>(nullable: false),
                    Cohort = table.Column<short>(nullable: false),
                    aidsplus = table.Column<float>(nullable: false),
                    aids = table.Column<float>(nullable: false),
                    aidstimesev = table.Column<float>(nullable: false),
                    aidstimesevplus = table.Column<float>(nullable: false),
                    arteplus = table.Column<float>(nullable: false),
                    arte = table.Column<float>(nullable: false),
                    arterthplus = table.Column<float>(nullable: false),
                    arterth = table.Column<float>(nullable: false),
                    artethplus = table.Column<float>(nullable: false),
                    arteth = table.Column<float>(nullable: false),
                    artlplus = table.Column<float>(nullable: false),
                    artl = table.Column<float>(nullable: false),
                    asthmaplus = table.Column<float>(nullable: false),
                    asthma = table.Column<float>(nullable: false),
                    cancervulvaplus = table.Column<float>(nullable: false),
                    cancervulva = table.Column<float>(nullable: false),
                    cancerovaryplus = table.Column<float>(nullable: false),
                    cancerovary = table.Column<float>(nullable: false),
                    cancerlipplus = table.Column<float>(nullable: false),
                    cancerlip = table.Column<float>(nullable: false),
                    cancerlipwefplus = table.Column<float>(nullable: false),
                    cancerlipwef = table.Column<float>(nullable: false),
                    cancerpenisplus = table.Column<float>(nullable: false),
                    cancerpenis = table.Column<float>(nullable: false),
                    cancerprostateplus = table.Column<float>(nullable: false),
                    cancerprostate = table.Column<float>(nullable: false),
                    cervixcancerplus = table.Column<float>(nullable: false),
                    cervixcancer = table.Column<float>(nullable: false),
                    colrectumcancerplus = table.Column<float>(nullable: false),
                    colrectumcancer = table.Column<float>(nullable: false),
                    endometcancerplus = table.Column<float>(nullable: false),
                    endometcancer = table.Column<float>(nullable: false),
                    liverplus = table.Column<float>(nullable: false),
                    liver = table.Column<float>(nullable: false),
                    liverhbvplus = table.Column<float>(nullable: false),
                    liverhbv = table.Column<float>(nullable: false),
                    liverhcvplus = table.Column<float>(nullable: false),
                    liverhcv = table.Column<float>(nullable: false),
                    liverusplus = table.Column<float>(nullable: false),
                    liverus = table.Column<float>(nullable: false),
                    lungcplus = table.Column<float>(nullable: false),
                    lungc = table.Column<float>(nullable: false),
                    mouthcplus = table.Column<float>(nullable: false),
                    mouthc = table.Column<float>(nullable: false),
                    hypershdplus = table.Column<float>(nullable: false),
                    hypershd = table.Column<float>(nullable: false),
                    nphshdplus = table.Column<float>(nullable: false),
                    nphshd = table.Column<float>(nullable: false),
                    othercancerplus = table.Column<float>(nullable: false),
                    othercancer = table.Column<float>(nullable: false),
                    diabetesplus = table.Column<float>(nullable: false),
                    diabetes = table.Column<float>(nullable: false),
                    epilepsyplus = table.Column<float>(nullable: false),
                    epilepsy = table.Column<float>(nullable: false),
                    ihdmiplus = table.Column<float>(nullable: false),
                    ihdmi = table.Column<float>(nullable: false),
                    ihdangplus = table.Column<float>(nullable: false),
                    ihdang = table.Column<float>(nullable: false),
                    ihdheartfplus = table.Column<float>(nullable: false),
                    ihdheartf = table.Column<float>(nullable: false),
                    ihdoplus = table.Column<float>(nullable: false),
                    ihdo = table.Column<float>(nullable: false),
                    mali = table.Column<float>(nullable: false),
                    malni = table.Column<float>(nullable: false),
                    malweq = table.Column<float>(nullable: false),
                    maluwo = table.Column<float>(nullable: false),
                    odsplus = table.Column<float>(nullable: false),
                    ods = table.Column<float>(nullable: false),
                    psychoplus = table.Column<float>(nullable: false),
                    psycho = table.Column<float>(nullable: false),
                    stkhaemplus = table.Column<float>(nullable: false),
                    stkhaem = table.Column<float>(nullable: false),
                    stkis1plus = table.Column<float>(nullable: false),
                    stkis1 = table.Column<float>(nullable: false),
                    stkis2plus = table.Column<float>(nullable: false),
                    stkis2 = table.Column<float>(nullable: false),
                    asthmaplusM = table.Column<float>(nullable: false),
                    asthmaM = table.Column<float>(nullable: false),
                    asthmaplusF = table.Column<float>(nullable: false),
                    asthmaF = table.Column<float>(nullable: false),
                    asthma15plus = table.Column<float>(nullable: false),
                    asthma15 = table.Column<float>(nullable: false),
                    cancervulvaplus2 = table.Column<float>(nullable: false),
                    cancervulva2 = table.Column<float>(nullable: false),
                    cancerovaryplus2 = table.Column<float>(nullable: false),
                    cancerovary2 = table.Column<float>(nullable: false),
                    cancerlipplus2 = table.Column<float>(nullable: false),
                    cancerlip2 = table.Column<float>(nullable: false),
                    cancerlipwefplus2 = table.Column<float>(nullable: false),
                    cancerlipwef2 = table.Column<float>(nullable: false),
                    cancerpenisplus2 = table.Column<float>(nullable: false),
                    cancerpenis2 = table.Column<float>(nullable: false),
                    cancerprostateplus2 = table.Column<float>(nullable: false),
                    cancerprostate2 = table.Column<float>(nullable: false),
                    cervixcancerplus2 = table.Column<float>(nullable: false),
                    cervixcancer2 = table.Column<float>(nullable: false),
                    colrectumcancerplus2 = table.Column<float>(nullable: false),
                    colrectumcancer2 = table.Column<float>(nullable: false),
                    endometcancerplus2 = table.Column<float>(nullable: false),
                    endometcancer2 = table.Column<float>(nullable: false),
                    liverplus2 = table.Column<float>(nullable: false),
                    liver2 = table.Column<float>(nullable: false),
                    lungcplus2 = table.Column<float>(nullable: false),
                    lungc2 = table.Column<float>(nullable: false),
                    mouthcplus2 = table.Column<float>(nullable: false),
                    mouthc2 = table.Column<float>(nullable: false),
                    hypershdplus2 = table.Column<float>(nullable: false),
                    hypershd2 = table.Column<float>(nullable: false),
                    nphshdplus2 = table.Column<float>(nullable: false),
                    nphshd2 = table.Column<float>(nullable: false),
                    othercancerplus2 = table.Column<float>(nullable: false),
                    othercancer2 = table.Column<float>(nullable: false),
                    diabetesplus2 = table.Column<float>(nullable: false),
                    diabetes2 = table.Column<float>(nullable: false),
                    ihdheartfplus2 = table.Column<float>(nullable: false),
                    ihdheartf2 = table.Column<float>(nullable: false),
                    ihdangplus2 = table.Column<float>(nullable: false),
                    ihdang2 = table.Column<float>(nullable: false),
                    ihdoplus2 = table.Column<float>(nullable: false),
                    ihdo2 = table.Column<float>(nullable: false),
                    ihdmiplus2 = table.Column<float>(nullable: false),
                    ihdmi2 = table.Column<float>(nullable: false),
                    poppyearsM = table.Column<float>(nullable: false),
                    poppyearsF = table.Column<float>(nullable: false),
                    stroke1HEMplus = table.Column<float>(nullable: false),
                    stroke1HEM = table.Column<float>(nullable: false),
                    stroke2ISplus = table.Column<float>(nullable: false),
                    stroke2IS = table.Column<float>(nullable: false),
                    epilepsyplus2 = table.Column<float>(nullable: false),
                    epilepsy2 = table.Column<float>(nullable: false)
                },
                constraints: table =>
                {
                    // The same three-part key as the other result tables, so there is one row per
                    // Case, Time and Cohort.
                    table.PrimaryKey("pk_morb_det_base_case", x => new { x.Case, x.Time, x.Cohort });
                });

            // Carries the same 24 male and female column names as mor_det_base_case but has no
            // Time column. It therefore holds one set of values per Case and Cohort, with no time
            // dimension.
            migrationBuilder.CreateTable(
                name: "mor_det_factors",
                columns: table => new
                {
                    Case = table.Column<short>(nullable: false),
                    Cohort = table.Column<short>(nullable: false),
                    AIDSmale = table.Column<float>(nullable: false),
                    AIDSfemale = table.Column<float>(nullable: false),
                    haqmale = table.Column<float>(nullable: false),
                    haqfemale = table.Column<float>(nullable: false),
                    malmale = table.Column<float>(nullable: false),
                    malfemale = table.Column<float>(nullable: false),
                    cvdmale = table.Column<float>(nullable: false),
                    cvdfemale = table.Column<float>(nullable: false),
                    cancmale = table.Column<float>(nullable: false),
                    cancfemale = table.Column<float>(nullable: false),
                    lriemale = table.Column<float>(nullable: false),
                    lriefemale = table.Column<float>(nullable: false),
                    choremale = table.Column<float>(nullable: false),
                    chorefemale = table.Column<float>(nullable: false),
                    respmale = table.Column<float>(nullable: false),
                    respfemale = table.Column<float>(nullable: false),
                    digmale = table.Column<float>(nullable: false),
                    digfemale = table.Column<float>(nullable: false),
                    injmale = table.Column<float>(nullable: false),
                    injfemale = table.Column<float>(nullable: false),
                    othmale = table.Column<float>(nullable: false),
                    othfemale = table.Column<float>(nullable: false),
                    roadmale = table.Column<float>(nullable: false),
                    roadfemale = table.Column<float>(nullable: false)
                },
                constraints: table =>
                {
                    // The key is only (Case, Cohort), so two rows that would differ only by time
                    // cannot be stored here.
                    table.PrimaryKey("pk_mor_det_factors", x => new { x.Case, x.Cohort });
                });

            // Holds one non-nullable Male and Female pair per Case and Cohort, keyed like
            // mor_det_factors.
            migrationBuilder.CreateTable(
                name: "mor_det_norm_factors",
                columns: table => new
                {
                    Case = table.Column<short>(nullable: false),
                    Cohort = table.Column<short>(nullable: false),
                    Male = table.Column<float>(nullable: false),
                    Female = table.Column<float>(nullable: false)
                },
                constraints: table =>
                {
                    // This two-part key allows one normalisation row per Case and Cohort, and a
                    // duplicate pair is rejected.
                    table.PrimaryKey("pk_mor_det_norm_factors", x => new { x.Case, x.Cohort });
                });

            // This table name is in PascalCase, unlike the snake_case names above. Its six value
            // columns are all nullable floats on the usual Case, Time, Cohort key.
            migrationBuilder.CreateTable(
                name: "EdnGradsBaseCase",
                columns: table => new
                {
                    Case = table.Column<short>(nullable: false),
                    Time = table.Column<short>(nullable: false),
                    Cohort = table.Column<short>(nullable: false),
                    Primary = table.Column<float>(nullable: true),
                    Secondary = table.Column<float>(nullable: true),
                    UpperSecondary = table.Column<float>(nullable: true),
                    Tertiary = table.Column<float>(nullable: true),
                    HEF = table.Column<float>(nullable: true),
                    Innovation = table.Column<float>(nullable: true)
                },
                constraints: table =>
                {
                    // The constraint name is not built from the table name: it reads
                    // pk_EdnGrads_base_case. Any later migration that drops or renames this key
                    // must use that exact string.
                    table.PrimaryKey("pk_EdnGrads_base_case", x => new { x.Case, x.Time, x.Cohort });
                });

            // Holds three nullable floats per Case, Time and Cohort.
            migrationBuilder.CreateTable(
                name: "EdnYears25BaseCase",
                columns: table => new
                {
                    Case = table.Column<short>(nullable: false),
                    Time = table.Column<short>(nullable: false),
                    Cohort = table.Column<short>(nullable: false),
                    Primary = table.Column<float>(nullable: true),
                    Secondary = table.Column<float>(nullable: true),
                    Tertiary = table.Column<float>(nullable: true)
                },
                constraints: table =>
                {
                    // The constraint name follows the pk_..._base_case pattern rather than the
                    // table name, as with EdnGradsBaseCase.
                    table.PrimaryKey("pk_EdnYears25_base_case", x => new { x.Case, x.Time, x.Cohort });
                });

            // Has the same columns and key shape as EdnYears25BaseCase, but is a separate table,
            // so rows in one do not affect the other.
            migrationBuilder.CreateTable(
                name: "EdnYears15BaseCase",
                columns: table => new
                {
                    Case = table.Column<short>(nullable: false),
                    Time = table.Column<short>(nullable: false),
                    Cohort = table.Column<short>(nullable: false),
                    Primary = table.Column<float>(nullable: true),
                    Secondary = table.Column<float>(nullable: true),
                    Tertiary = table.Column<float>(nullable: true)
                },
                constraints: table =>
                {
                    // The key is separate from the one on EdnYears25BaseCase, so the same Case,
                    // Time and Cohort triple may appear once in each table.
                    table.PrimaryKey("pk_EdnYears15_base_case", x => new { x.Case, x.Time, x.Cohort });
                });

            // Differs from the other result tables. It is keyed by a string Seq alone, Male and
            // Female are non-nullable shorts rather than floats, and Case and Time are nullable
            // and outside the key. Several rows may therefore share a Case and Time, or leave them
            // empty.
            migrationBuilder.CreateTable(
                name: "HLPROXIMATEDRIVERS",
                columns: table => new
                {
                    Seq = table.Column<string>(nullable: false),
                    Male = table.Column<short>(nullable: false),
                    Female = table.Column<short>(nullable: false),
                    Case = table.Column<short>(nullable: true),
                    Time = table.Column<short>(nullable: true),
                    Variable = table.Column<float>(nullable: true)
                },
                constraints: table =>
                {
                    // Every row needs a unique, non-null Seq string. No maximum length is given,
                    // so the column type is whatever the provider picks for an unbounded string
                    // key.
                    table.PrimaryKey("pk_HLPROXIMATEDRIVERS", x => x.Seq);
                });

            // Same shape as pop_base_case: nullable Male and Female floats per Case, Time and
            // Cohort.
            migrationBuilder.CreateTable(
                name: "StuntingByAge",
                columns: table => new
                {
                    Case = table.Column<short>(nullable: false),
                    Time = table.Column<short>(nullable: false),
                    Cohort = table.Column<short>(nullable: false),
                    Male = table.Column<float>(nullable: true),
                    Female = table.Column<float>(nullable: true)
                },
                constraints: table =>
                {
                    // A duplicate Case, Time and Cohort triple is rejected, as in the other
                    // age-keyed tables.
                    table.PrimaryKey("pk_StuntingByAge", x => new { x.Case, x.Time, x.Cohort });
                });

            // The seed rows are identified only by Seq, so the order of these inserts does not
            // matter. Seq 0 holds the youngest label and is inserted first, then the rest follow
            // from 21 down to 1.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)0, "infants" });

            // Seq 21 is the open-ended top band, and the highest cohort key seeded. A result row
            // with a Cohort above 21 would have no label.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)21, "100+" });

            // For Seq n from 2 to 20, the band runs from 5(n-1) to 5(n-1)+4. Here n is 20, so the
            // band is 95 to 99.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)20, "95-99" });

            // With n = 19, 5 × 18 = 90, so the band is 90 to 94.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)19, "90-94" });

            // With n = 18, 5 × 17 = 85, so the band is 85 to 89.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)18, "85-89" });

            // With n = 17, 5 × 16 = 80, giving 80 to 84.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)17, "80-84" });

            // With n = 16, 5 × 15 = 75, giving 75 to 79.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)16, "75-79" });

            // With n = 15, 5 × 14 = 70, giving 70 to 74.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)15, "70-74" });

            // With n = 14, 5 × 13 = 65, giving 65 to 69.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)14, "65-69" });

            // With n = 13, 5 × 12 = 60, giving 60 to 64.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)13, "60-64" });

            // With n = 12, 5 × 11 = 55, giving 55 to 59.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)12, "55-59" });

            // With n = 11, 5 × 10 = 50, giving 50 to 54.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)11, "50-54" });

            // With n = 10, 5 × 9 = 45, giving 45 to 49.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)10, "45-49" });

            // With n = 9, 5 × 8 = 40, giving 40 to 44.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)9, "40-44" });

            // With n = 8, 5 × 7 = 35, giving 35 to 39.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)8, "35-39" });

            // With n = 7, 5 × 6 = 30, giving 30 to 34.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)7, "30-34" });

            // With n = 6, 5 × 5 = 25, giving 25 to 29.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)6, "25-29" });

            // With n = 5, 5 × 4 = 20, giving 20 to 24.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)5, "20-24" });

            // With n = 4, 5 × 3 = 15, giving 15 to 19.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)4, "15-19" });

            // With n = 3, 5 × 2 = 10, giving 10 to 14.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)3, "10-14" });

            // With n = 2, 5 × 1 = 5, giving 5 to 9. This is the lowest Seq that follows the
            // five-year rule.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)2, "5-9" });

            // Seq 1 is a four-year band. Together with Seq 0 it covers the ages below 5, which is
            // why the regular bands start at Seq 2 with age 5. In all, 22 cohort rows are seeded,
            // Seq 0 through 21.
            migrationBuilder.InsertData(
                table: "dim_cohort",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)1, "1-4" });

            // Gender keys start at 1, not 0. The result tables above keep sex as separate Male and
            // Female columns rather than a gender key column.
            migrationBuilder.InsertData(
                table: "dim_gender",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)1, "Male" });

            // This is the last operation in Up, so both lookups are fully seeded only once every
            // table above has been created.
            migrationBuilder.InsertData(
                table: "dim_gender",
                columns: new string[] { "Seq", "Name" },
                values: new object[] { (short)2, "Female" });
        }
    }
}
