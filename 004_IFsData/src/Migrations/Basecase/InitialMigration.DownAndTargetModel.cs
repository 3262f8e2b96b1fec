/*
 * Defines how the database schema from the initial migration is rolled back and what model Entity
 * Framework Core should see once it is applied. Down drops each table, while BuildTargetModel
 * describes five entities: four lookup dimensions (cohort, gender, region, time) and a population
 * fact table keyed by their ids. Cohort and gender rows are seeded here, so they exist as soon as
 * the migration runs.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Metadata;
using Microsoft.EntityFrameworkCore.Migrations;
using IFs.Data;

namespace IFs.Data.Migrations.Basecase
{
    public partial class InitialMigration : Migration
    {
        /// <summary>
        /// Reverses the schema by dropping all sixteen tables that Up creates; none declares a
        /// foreign key, so the drop order carries no dependency.
        /// </summary>
        protected override void Down(MigrationBuilder migrationBuilder)
        {
            migrationBuilder.DropTable(
                name: "dim_cohort");

            migrationBuilder.DropTable(
                name: "dim_gender");

            migrationBuilder.DropTable(
                name: "dim_region");

            migrationBuilder.DropTable(
                name: "dim_time");

            // Fact tables are dropped after the dimension tables; with no foreign keys in place,
            // reordering these calls has no effect on the result.
            migrationBuilder.DropTable(
                name: "pop_base_case");

            migrationBuilder.DropTable(
                name: "fer_base_case");

            migrationBuilder.DropTable(
                name: "mor_base_case");

            migrationBuilder.DropTable(
                name: "mor_det_base_case");

            migrationBuilder.DropTable(
                name: "morb_det_base_case");

            migrationBuilder.DropTable(
                name: "mor_det_factors");

            migrationBuilder.DropTable(
                name: "mor_det_norm_factors");

            migrationBuilder.DropTable(
                name: "EdnGradsBaseCase");

            migrationBuilder.DropTable(
                name: "EdnYears25BaseCase");

            migrationBuilder.DropTable(
                name: "EdnYears15BaseCase");

            migrationBuilder.DropTable(
                name: "HLPROXIMATEDRIVERS");

            migrationBuilder.DropTable(
                name: "StuntingByAge");
        }

        /// <summary>
        /// Entity Framework Core compares the next scaffolded migration against this snapshot, so
        /// it has to match the schema that Up produces.
        /// </summary>
        protected override void BuildTargetModel(ModelBuilder modelBuilder)
        {
            // Records which tooling version produced this snapshot.
            modelBuilder
                .HasAnnotation("ProductVersion", "2.2.0-rtm-35687");

            // Entities are named by string rather than by CLR type, so the snapshot does not need
            // those classes to compile.
            modelBuilder.Entity("IFs.Data.CohortBucket", b =>
                {
                    b.Property<short>("Seq");

                    // IsRequired makes Name non-nullable, so inserting a bucket without a name
                    // fails at the database.
                    b.Property<string>("Name")
                        .IsRequired()
                        .HasColumnName("Name");

                    b.HasKey("Seq");

                    b.ToTable("dim_cohort");

                    // The 22 seed rows map Seq to an age band: 0 is "infants", 1 is "1-4", then
                    // five-year bands, so Seq 5 gives "20-24", ending at 21 for "100+". Changing
                    // any row means the next migration emits update or delete statements for seed
                    // data.
                    b.HasData(
                        new { Seq = (short)0, Name = "infants" },
                        new { Seq = (short)1, Name = "1-4" },
                        new { Seq = (short)2, Name = "5-9" },
                        new { Seq = (short)3, Name = "10-14" },
                        new { Seq = (short)4, Name = "15-19" },
                        new { Seq = (short)5, Name = "20-24" },
                        new { Seq = (short)6, Name = "25-29" },
                        new { Seq = (short)7, Name = "30-34" },
                        new { Seq = (short)8, Name = "35-39" },
                        new { Seq = (short)9, Name = "40-44" },
                        new { Seq = (short)10, Name = "45-49" },
                        new { Seq = (short)11, Name = "50-54" },
                        new { Seq = (short)12, Name = "55-59" },
                        new { Seq = (short)13, Name = "60-64" },
                        new { Seq = (short)14, Name = "65-69" },
                        new { Seq = (short)15, Name = "70-74" },
                        new { Seq = (short)16, Name = "75-79" },
                        new { Seq = (short)17, Name = "80-84" },
                        new { Seq = (short)18, Name = "85-89" },
                        new { Seq = (short)19, Name = "90-94" },
                        new { Seq = (short)20, Name = "95-99" },
                        new { Seq = (short)21, Name = "100+" });
                });

            modelBuilder.Entity("IFs.Data.GenderBucket", b =>
                {
                    b.Property<short>("Seq");

                    b.Property<string>("Name")
                        .IsRequired()
                        .HasColumnName("Name");

                    b.HasKey("Seq");

                    b.ToTable("dim_gender");

                    // Gender keys start at 1, whereas cohort keys start at 0.
                    b.HasData(
                        new { Seq = (short)1, Name = "Male" },
                        new { Seq = (short)2, Name = "Female" });
                });

            modelBuilder.Entity("IFs.Data.PopBasecase", b =>
                {
                    b.Property<short>("TimeId");

                    b.Property<short>("RegionId");

                    b.Property<short>("CohortId");

                    b.Property<short>("GenderId");

                    // Value is nullable, so a combination can hold a row with no figure.
                    b.Property<float?>("Value")
                        .HasColumnName("Value");

                    // The four-part key allows one value per time, region, cohort and gender
                    // combination. No relationships are declared, so the database does not check
                    // that these ids exist in the dimension tables.
                    b.HasKey("TimeId", "RegionId", "CohortId", "GenderId");

                    b.ToTable("pop_base_case");
                });

            // Region and time have no HasData call, so this migration leaves dim_region and
            // dim_time empty.
            modelBuilder.Entity("IFs.Data.RegionBucket", b =>
                {
                    b.Property<short>("Seq");

                    b.Property<string>("Name")
                        .IsRequired()
                        .HasColumnName("Name");

                    b.HasKey("Seq");

                    b.ToTable("dim_region");
                });

            modelBuilder.Entity("IFs.Data.TimeBucket", b =>
                {
                    b.Property<short>("Seq");

                    b.Property<string>("Name")
                        .IsRequired()
                        .HasColumnName("Name");

                    b.HasKey("Seq");

                    b.ToTable("dim_time");
                });
        }
    }
}
