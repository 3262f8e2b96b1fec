/*
 * Keeps a SQLite working database of base-case results and fills it quickly from model arrays or
 * prepared rows, using EF Core for the schema and seeding but raw prepared commands for the bulk
 * writes. Open builds the context on a working file and either wipes and rebuilds it, seeding the
 * time and region buckets from the source dimensions, or only applies migrations. It then calls
 * Enter, which opens the connection, relaxes SQLite durability and starts one long EF transaction
 * that Dispose commits through Exit. Each insert method prepares one parameterized INSERT and
 * reruns it per row, opening its own transaction only when none is running. Add and Flush instead
 * stage entities in the change tracker and save them together.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Infrastructure;

namespace IFs.Data {
    using Microsoft.Data.Sqlite;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using NLog;

    /// <summary>
    /// Serves as both the EF Core model for the working database and the IBasecase writer handed
    /// back by Open. The bulk writers use the connection as it stands and never open it themselves.
    /// Enter opens it, so an instance that comes from Open is ready for writing. An instance made
    /// with a constructor alone has no open connection and no running transaction until something
    /// else provides them.
    /// </summary>
    internal class BasecaseContext : DbContext, IBasecase {
        /// <summary>
        /// Shared by all instances. In the code shown it is used only by OnConfiguring and
        /// OnModelCreating, which log a failure here and then rethrow it to their caller.
        /// </summary>
        static Logger _logger = NLog.LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Each set maps its entity to the table named by the Table attribute on the matching
        /// partial class. The composite keys are set in OnModelCreating, so a second insert of the
        /// same key into any of these tables fails, whether it comes through a bulk writer or
        /// through Add and Flush.
        /// </summary>
        internal virtual DbSet<PopBasecase> PopBasecase { get; set; }

        internal virtual DbSet<FerBasecase> FerBasecase { get; set; }

        internal virtual DbSet<MorBasecase> MorBasecase { get; set; }

        internal virtual DbSet<MorDetBaseCase> MorDetBaseCase { get; set; }

        internal virtual DbSet<MorbDetBaseCase> MorbDetBaseCase { get; set; }

        internal virtual DbSet<MorDetFactors> MorDetFactors { get; set; }

        internal virtual DbSet<MorDetNormFactors> MorDetNormFactors { get; set; }

        /// <summary>
        /// Keyed on Years, NCohorts and Region rather than on the TimeId, RegionId and CohortId
        /// names that most of the other tables use. BulkInsertStunt fills those three columns in
        /// that order from the time, cohort and region values.
        /// </summary>
        internal virtual DbSet<StuntingByAge> StuntingByAge { get; set; }

        internal virtual DbSet<EdnGradsBaseCase> EdnGradsBaseCase { get; set; }

        internal virtual DbSet<EdnYears25BaseCase> EdnYears25BaseCase { get; set; }

        internal virtual DbSet<EdnYears15BaseCase> EdnYears15BaseCase { get; set; }

        /// <summary>
        /// The four bucket sets are lookup tables. Truncate fills the time and region buckets from
        /// the source dimensions. The cohort and gender buckets come from the HasData seeds in
        /// OnModelCreating, so migrations create them.
        /// </summary>
        internal virtual DbSet<TimeBucket> TimeBuckets { get; set; }

        internal virtual DbSet<RegionBucket> RegionBuckets { get; set; }

        internal virtual DbSet<CohortBucket> CohortBuckets { get; set; }

        internal virtual DbSet<GenderBucket> GenderBuckets { get; set; }

        /// <summary>
        /// Keyed on all five descriptive columns, VarName, Year, Region, Dim2 and Dim3. This lets
        /// the same variable and year hold several rows per region, as long as they differ in Dim2
        /// or Dim3.
        /// </summary>
        internal virtual DbSet<HLPROXIMATEDRIVERS> HLPROXIMATEDRIVERS { get; set; }

        /// <summary>
        /// Read only by OnConfiguring. When set and not empty, it replaces the default database
        /// file name in the configured connection string. The parameterless constructor and the
        /// options constructor leave it null, so the default name stays.
        /// </summary>
        private string _sWorkingFileName;

        /// <summary>
        /// The connection EF Core manages, used directly by the bulk writers so each insert skips
        /// change tracking. A writer joins the transaction Enter leaves open, and opens its own only
        /// when none is open.
        /// </summary>
        private SqliteConnection conn { get { return this.Database.GetDbConnection() as SqliteConnection; } }

        /// <summary>
        /// Copies already-built population rows into pop_base_case. The loop walks the sequence and
        /// inserts one row for each element. The same pattern recurs in every BulkInsert overload
        /// and BulkInsert* method below: one prepared command, values rebound per row, and one
        /// commit at the end when this method owns the transaction.
        /// </summary>
        public void BulkInsert(IEnumerable<PopBasecase> bulk) {
            // When Enter's transaction is running, trx is null. A using block accepts a null
            // resource and simply disposes nothing, and the later trx?.Commit() does nothing, so
            // these rows become durable only when the outer transaction commits. Otherwise the
            // method opens its own transaction on the raw connection. If an insert throws before
            // Commit, disposing that uncommitted transaction rolls back every row this call has
            // written.
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                // The command comes from the same connection that EF Core manages, so its inserts
                // land in the same database file and session as the EF work.
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [pop_base_case] (
                        [TimeId],
                        [RegionId],
                        [CohortId],
                        [PopulationMales],
                        [PopulationFemales]
                    ) VALUES (
                        $TimeId,
                        $RegionId, 
                        $CohortId, 
                        $PopulationMales,
                        $PopulationFemales
                    );";

                    // The loop sets values by position, so the order of these calls must match the
                    // Parameters[i] indexes used below. Each name must also match a $ placeholder
                    // in the SQL. Inserting a parameter in the middle means shifting every later
                    // index.
                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("PopulationMales", SqliteType.Real);
                    cmd.AddParameter("PopulationFemales", SqliteType.Real);
                    // The statement is compiled once here. Each row afterwards only rebinds values
                    // and executes again, so the SQL text is parsed once per call instead of once
                    // per row.
                    cmd.Prepare();
                    // The sequence is enumerated once, inside the transaction, so a lazy query
                    // supplying the rows runs at this point. An empty sequence inserts nothing,
                    // but a transaction the method opened itself is still committed. A row whose
                    // time, region and cohort already exist makes SQLite reject the insert and
                    // stops the loop at that row.
                    foreach (PopBasecase row in bulk) {
                        cmd.Parameters[0].Value = row.TimeId;
                        cmd.Parameters[1].Value = row.RegionId;
                        cmd.Parameters[2].Value = row.CohortId;
                        cmd.Parameters[3].Value = row.PopulationMales;
                        cmd.Parameters[4].Value = row.PopulationFemales;
                        cmd.ExecuteNonQuery();
                    }
                }
                // Runs only after every row has been inserted, so a transaction this method opened
                // holds either all of the rows from this call or none of them.
                trx?.Commit();
            }
        }

        /// <summary>
        /// Same pattern as the population overload, with a single Fertility value per time, region
        /// and cohort key instead of a male and female pair.
        /// </summary>
        public void BulkInsert(IEnumerable<FerBasecase> bulk) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [fer_base_case] (
                        [TimeId],
                        [RegionId],
                        [CohortId],
                        [Fertility]
                    ) VALUES (
                        $TimeId,
                        $RegionId, 
                        $CohortId, 
                        $Fertility
                    );";

                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("Fertility", SqliteType.Real);
                    cmd.Prepare();
                    foreach (FerBasecase row in bulk) {
                        cmd.Parameters[0].Value = row.TimeId;
                        cmd.Parameters[1].Value = row.RegionId;
                        cmd.Parameters[2].Value = row.CohortId;
                        cmd.Parameters[3].Value = row.Fertility;
                        cmd.ExecuteNonQuery();
                    }
                }
                trx?.Commit();
            }

        }

        /// <summary>
        /// Same pattern for mor_base_case, with one mortality value per gender. The values are
        /// stored exactly as given; any per-thousand rate conversion happens only in the
        /// BulkInsertMor overload that takes a population array.
        /// </summary>
        public void BulkInsert(IEnumerable<MorBasecase> bulk) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [mor_base_case] (
                        [TimeId],
                        [RegionId],
                        [CohortId],
                        [MortalityMales],
                        [MortalityFemales]
                    ) VALUES (
                        $TimeId,
                        $RegionId, 
                        $CohortId, 
                        $MortalityMales,
                        $MortalityFemales
                    );";

                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("MortalityMales", SqliteType.Real);
                    cmd.AddParameter("MortalityFemales", SqliteType.Real);
                    cmd.Prepare();
                    foreach (MorBasecase row in bulk) {
                        cmd.Parameters[0].Value = row.TimeId;
                        cmd.Parameters[1].Value = row.RegionId;
                        cmd.Parameters[2].Value = row.CohortId;
                        cmd.Parameters[3].Value = row.MortalityMales;
                        cmd.Parameters[4].Value = row.MortalityFemales;
                        cmd.ExecuteNonQuery();
                    }
                }
                trx?.Commit();
            }

        }

        /// <summary>
        /// Copies detailed mortality rows, with three key columns and thirty-six per-cause values.
        /// Parameter index i binds the i-th column in the INSERT list. Each value comes from the
        /// row property of the same name, so no totals are derived here, unlike in
        /// BulkInsertMorDet.
        /// </summary>
        public void BulkInsert(IEnumerable<MorDetBaseCase> bulk) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [mor_det_base_case] (
                        [TimeId],
                        [RegionId], 
                        [CohortId], 
                        [MortPerMalesComDis],
                        [MortPerFeMalesComDis],
                        [MortPerMalesNonComDis],
                        [MortPerFeMalesNonComDis],
                        [MortPerMalesInjuries],
                        [MortPerFeMalesInjuries],
                        [MaligNeoPlasMales],
                        [MaligNeoPlasFemales],
                        [CardioVascMales],
                        [CardioVascFemales],
                        [DigestiveMales],
                        [DigestiveFemales],
                        [RespiratoryMales],
                        [RespiratoryFemales],
                        [OtherG2Males],
                        [OtherG2Females],
                        [RoadTrafficAccMales],
                        [RoadTrafficAccFemales],
                        [OtherunintInjMales],
                        [OtherunintInjFemales],
                        [IntenInjMales],
                        [IntenInjFemales],
                        [DiabetesMales],
                        [DiabetesFemales],
                        [AIDSMales],
                        [AIDSFemales],
                        [ComDisNoAIDSMales],
                        [ComDisNoAIDSFemales],
                        [DiarrheaMales],
                        [DiarrheaFemales],
                        [MalariaMales],
                        [MalariaFemales],
                        [RespInfMales],
                        [RespInfFemales],
                        [MentalHealthMales],
                        [MentalHealthFemales]
                    ) VALUES (
                        $TimeId,
                        $RegionId, 
                        $CohortId, 
                        $MortPerMalesComDis,
                        $MortPerFeMalesComDis,
                        $MortPerMalesNonComDis,
                        $MortPerFeMalesNonComDis,
                        $MortPerMalesInjuries,
                        $MortPerFeMalesInjuries,
                        $MaligNeoPlasMales,
                        $MaligNeoPlasFemales,
                        $CardioVascMales,
                        $CardioVascFemales,
                        $DigestiveMales,
                        $DigestiveFemales,
                        $RespiratoryMales,
                        $RespiratoryFemales,
                        $OtherG2Males,
                        $OtherG2Females,
                        $RoadTrafficAccMales,
                        $RoadTrafficAccFemales,
                        $OtherunintInjMales,
                        $OtherunintInjFemales,
                        $IntenInjMales,
                        $IntenInjFemales,
                        $DiabetesMales,
                        $DiabetesFemales,
                        $AIDSMales,
                        $AIDSFemales,
                        $ComDisNoAIDSMales,
                        $ComDisNoAIDSFemales,
                        $DiarrheaMales,
                        $DiarrheaFemales,
                        $MalariaMales,
                        $MalariaFemales,
                        $RespInfMales,
                        $RespInfFemales,
                        $MentalHealthMales,
                        $MentalHealthFemales
                    );";

                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("MortPerMalesComDis", SqliteType.Real);
                    cmd.AddParameter("MortPerFeMalesComDis", SqliteType.Real);
                    cmd.AddParameter("MortPerMalesNonComDis", SqliteType.Real);
                    cmd.AddParameter("MortPerFeMalesNonComDis", SqliteType.Real);
                    cmd.AddParameter("MortPerMalesInjuries", SqliteType.Real);
                    cmd.AddParameter("MortPerFeMalesInjuries", SqliteType.Real);
                    cmd.AddParameter("MaligNeoPlasMales", SqliteType.Real);
                    cmd.AddParameter("MaligNeoPlasFemales", SqliteType.Real);
                    cmd.AddParameter("CardioVascMales", SqliteType.Real);
                    cmd.AddParameter("CardioVascFemales", SqliteType.Real);
                    cmd.AddParameter("DigestiveMales", SqliteType.Real);
                    cmd.AddParameter("DigestiveFemales", SqliteType.Real);
                    cmd.AddParameter("RespiratoryMales", SqliteType.Real);
                    cmd.AddParameter("RespiratoryFemales", SqliteType.Real);
                    cmd.AddParameter("OtherG2Males", SqliteType.Real);
                    cmd.AddParameter("OtherG2Females", SqliteType.Real);
                    cmd.AddParameter("RoadTrafficAccMales", SqliteType.Real);
                    cmd.AddParameter("RoadTrafficAccFemales", SqliteType.Real);
                    cmd.AddParameter("OtherunintInjMales", SqliteType.Real);
                    cmd.AddParameter("OtherunintInjFemales", SqliteType.Real);
                    cmd.AddParameter("IntenInjMales", SqliteType.Real);
                    cmd.AddParameter("IntenInjFemales", SqliteType.Real);
                    cmd.AddParameter("DiabetesMales", SqliteType.Real);
                    cmd.AddParameter("DiabetesFemales", SqliteType.Real);
                    cmd.AddParameter("AIDSMales", SqliteType.Real);
                    cmd.AddParameter("AIDSFemales", SqliteType.Real);
                    cmd.AddParameter("ComDisNoAIDSMales", SqliteType.Real);
                    cmd.AddParameter("ComDisNoAIDSFemales", SqliteType.Real);
                    cmd.AddParameter("DiarrheaMales", SqliteType.Real);
                    cmd.AddParameter("DiarrheaFemales", SqliteType.Real);
                    cmd.AddParameter("MalariaMales", SqliteType.Real);
                    cmd.AddParameter("MalariaFemales", SqliteType.Real);
                    cmd.AddParameter("RespInfMales", SqliteType.Real);
                    cmd.AddParameter("RespInfFemales", SqliteType.Real);
                    cmd.AddParameter("MentalHealthMales", SqliteType.Real);
                    cmd.AddParameter("MentalHealthFemales", SqliteType.Real);
                    cmd.Prepare();
                    // The assignments follow the column list one for one. Index 0 to 2 are the
                    // keys, and index 3 to 38 are the cause values in male and female pairs.
                    foreach (MorDetBaseCase row in bulk) {
                        cmd.Parameters[0].Value = row.TimeId;
                        cmd.Parameters[1].Value = row.RegionId;
                        cmd.Parameters[2].Value = row.CohortId;
                        cmd.Parameters[3].Value = row.MortPerMalesComDis;
                        cmd.Parameters[4].Value = row.MortPerFeMalesComDis;
                        cmd.Parameters[5].Value = row.MortPerMalesNonComDis;
                        cmd.Parameters[6].Value = row.MortPerFeMalesNonComDis;
                        cmd.Parameters[7].Value = row.MortPerMalesInjuries;
                        cmd.Parameters[8].Value = row.MortPerFeMalesInjuries;
                        cmd.Parameters[9].Value = row.MaligNeoPlasMales;
                        cmd.Parameters[10].Value = row.MaligNeoPlasFemales;
                        cmd.Parameters[11].Value = row.CardioVascMales;
                        cmd.Parameters[12].Value = row.CardioVascFemales;
                        cmd.Parameters[13].Value = row.DigestiveMales;
                        cmd.Parameters[14].Value = row.DigestiveFemales;
                        cmd.Parameters[15].Value = row.RespiratoryMales;
                        cmd.Parameters[16].Value = row.RespiratoryFemales;
                        cmd.Parameters[17].Value = row.OtherG2Males;
                        cmd.Parameters[18].Value = row.OtherG2Females;
                        cmd.Parameters[19].Value = row.RoadTrafficAccMales;
                        cmd.Parameters[20].Value = row.RoadTrafficAccFemales;
                        cmd.Parameters[21].Value = row.OtherunintInjMales;
                        cmd.Parameters[22].Value = row.OtherunintInjFemales;
                        cmd.Parameters[23].Value = row.IntenInjMales;
                        cmd.Parameters[24].Value = row.IntenInjFemales;
                        cmd.Parameters[25].Value = row.DiabetesMales;
                        cmd.Parameters[26].Value = row.DiabetesFemales;
                        cmd.Parameters[27].Value = row.AIDSMales;
                        cmd.Parameters[28].Value = row.AIDSFemales;
                        cmd.Parameters[29].Value = row.ComDisNoAIDSMales;
                        cmd.Parameters[30].Value = row.ComDisNoAIDSFemales;
                        cmd.Parameters[31].Value = row.DiarrheaMales;
                        cmd.Parameters[32].Value = row.DiarrheaFemales;
                        cmd.Parameters[33].Value = row.MalariaMales;
                        cmd.Parameters[34].Value = row.MalariaFemales;
                        cmd.Parameters[35].Value = row.RespInfMales;
                        cmd.Parameters[36].Value = row.RespInfFemales;
                        cmd.Parameters[37].Value = row.MentalHealthMales;
                        cmd.Parameters[38].Value = row.MentalHealthFemales;
                        cmd.ExecuteNonQuery();
                    }
                }
                trx?.Commit();
            }

        }

        /// <summary>
        /// Same layout as the detailed mortality overload, but for morb_det_base_case. The first
        /// six values use the Morb prefix instead of Mort, and every value is copied from the row
        /// as is.
        /// </summary>
        public void BulkInsert(IEnumerable<MorbDetBaseCase> bulk) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [morb_det_base_case] (
                        [TimeId],
                        [RegionId], 
                        [CohortId], 
                        [MorbPerMalesComDis],
                        [MorbPerFeMalesComDis],
                        [MorbPerMalesNonComDis],
                        [MorbPerFeMalesNonComDis],
                        [MorbPerMalesInjuries],
                        [MorbPerFeMalesInjuries],
                        [MaligNeoPlasMales],
                        [MaligNeoPlasFemales],
                        [CardioVascMales],
                        [CardioVascFemales],
                        [DigestiveMales],
                        [DigestiveFemales],
                        [RespiratoryMales],
                        [RespiratoryFemales],
                        [OtherG2Males],
                        [OtherG2Females],
                        [RoadTrafficAccMales],
                        [RoadTrafficAccFemales],
                        [OtherunintInjMales],
                        [OtherunintInjFemales],
                        [IntenInjMales],
                        [IntenInjFemales],
                        [DiabetesMales],
                        [DiabetesFemales],
                        [AIDSMales],
                        [AIDSFemales],
                        [ComDisNoAIDSMales],
                        [ComDisNoAIDSFemales],
                        [DiarrheaMales],
                        [DiarrheaFemales],
                        [MalariaMales],
                        [MalariaFemales],
                        [RespInfMales],
                        [RespInfFemales],
                        [MentalHealthMales],
                        [MentalHealthFemales]
                    ) VALUES (
                        $TimeId,
                        $RegionId, 
                        $CohortId, 
                        $MorbPerMalesComDis,
                        $MorbPerFeMalesComDis,
                        $MorbPerMalesNonComDis,
                        $MorbPerFeMalesNonComDis,
                        $MorbPerMalesInjuries,
                        $MorbPerFeMalesInjuries,
                        $MaligNeoPlasMales,
                        $MaligNeoPlasFemales,
                        $CardioVascMales,
                        $CardioVascFemales,
                        $DigestiveMales,
                        $DigestiveFemales,
                        $RespiratoryMales,
                        $RespiratoryFemales,
                        $OtherG2Males,
                        $OtherG2Females,
                        $RoadTrafficAccMales,
                        $RoadTrafficAccFemales,
                        $OtherunintInjMales,
                        $OtherunintInjFemales,
                        $IntenInjMales,
                        $IntenInjFemales,
                        $DiabetesMales,
                        $DiabetesFemales,
                        $AIDSMales,
                        $AIDSFemales,
                        $ComDisNoAIDSMales,
                        $ComDisNoAIDSFemales,
                        $DiarrheaMales,
                        $DiarrheaFemales,
                        $MalariaMales,
                        $MalariaFemales,
                        $RespInfMales,
                        $RespInfFemales,
                        $MentalHealthMales,
                        $MentalHealthFemales
                    );";

                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("MorbPerMalesComDis", SqliteType.Real);
                    cmd.AddParameter("MorbPerFeMalesComDis", SqliteType.Real);
                    cmd.AddParameter("MorbPerMalesNonComDis", SqliteType.Real);
                    cmd.AddParameter("MorbPerFeMalesNonComDis", SqliteType.Real);
                    cmd.AddParameter("MorbPerMalesInjuries", SqliteType.Real);
                    cmd.AddParameter("MorbPerFeMalesInjuries", SqliteType.Real);
                    cmd.AddParameter("MaligNeoPlasMales", SqliteType.Real);
                    cmd.AddParameter("MaligNeoPlasFemales", SqliteType.Real);
                    cmd.AddParameter("CardioVascMales", SqliteType.Real);
                    cmd.AddParameter("CardioVascFemales", SqliteType.Real);
                    cmd.AddParameter("DigestiveMales", SqliteType.Real);
                    cmd.AddParameter("DigestiveFemales", SqliteType.Real);
                    cmd.AddParameter("RespiratoryMales", SqliteType.Real);
                    cmd.AddParameter("RespiratoryFemales", SqliteType.Real);
                    cmd.AddParameter("OtherG2Males", SqliteType.Real);
                    cmd.AddParameter("OtherG2Females", SqliteType.Real);
                    cmd.AddParameter("RoadTrafficAccMales", SqliteType.Real);
                    cmd.AddParameter("RoadTrafficAccFemales", SqliteType.Real);
                    cmd.AddParameter("OtherunintInjMales", SqliteType.Real);
                    cmd.AddParameter("OtherunintInjFemales", SqliteType.Real);
                    cmd.AddParameter("IntenInjMales", SqliteType.Real);
                    cmd.AddParameter("IntenInjFemales", SqliteType.Real);
                    cmd.AddParameter("DiabetesMales", SqliteType.Real);
                    cmd.AddParameter("DiabetesFemales", SqliteType.Real);
                    cmd.AddParameter("AIDSMales", SqliteType.Real);
                    cmd.AddParameter("AIDSFemales", SqliteType.Real);
                    cmd.AddParameter("ComDisNoAIDSMales", SqliteType.Real);
                    cmd.AddParameter("ComDisNoAIDSFemales", SqliteType.Real);
                    cmd.AddParameter("DiarrheaMales", SqliteType.Real);
                    cmd.AddParameter("DiarrheaFemales", SqliteType.Real);
                    cmd.AddParameter("MalariaMales", SqliteType.Real);
                    cmd.AddParameter("MalariaFemales", SqliteType.Real);
                    cmd.AddParameter("RespInfMales", SqliteType.Real);
                    cmd.AddParameter("RespInfFemales", SqliteType.Real);
                    cmd.AddParameter("MentalHealthMales", SqliteType.Real);
                    cmd.AddParameter("MentalHealthFemales", SqliteType.Real);
                    cmd.Prepare();
                    foreach (MorbDetBaseCase row in bulk) {
                        cmd.Parameters[0].Value = row.TimeId;
                        cmd.Parameters[1].Value = row.RegionId;
                        cmd.Parameters[2].Value = row.CohortId;
                        cmd.Parameters[3].Value = row.MorbPerMalesComDis;
                        cmd.Parameters[4].Value = row.MorbPerFeMalesComDis;
                        cmd.Parameters[5].Value = row.MorbPerMalesNonComDis;
                        cmd.Parameters[6].Value = row.MorbPerFeMalesNonComDis;
                        cmd.Parameters[7].Value = row.MorbPerMalesInjuries;
                        cmd.Parameters[8].Value = row.MorbPerFeMalesInjuries;
                        cmd.Parameters[9].Value = row.MaligNeoPlasMales;
                        cmd.Parameters[10].Value = row.MaligNeoPlasFemales;
                        cmd.Parameters[11].Value = row.CardioVascMales;
                        cmd.Parameters[12].Value = row.CardioVascFemales;
                        cmd.Parameters[13].Value = row.DigestiveMales;
                        cmd.Parameters[14].Value = row.DigestiveFemales;
                        cmd.Parameters[15].Value = row.RespiratoryMales;
                        cmd.Parameters[16].Value = row.RespiratoryFemales;
                        cmd.Parameters[17].Value = row.OtherG2Males;
                        cmd.Parameters[18].Value = row.OtherG2Females;
                        cmd.Parameters[19].Value = row.RoadTrafficAccMales;
                        cmd.Parameters[20].Value = row.RoadTrafficAccFemales;
                        cmd.Parameters[21].Value = row.OtherunintInjMales;
                        cmd.Parameters[22].Value = row.OtherunintInjFemales;
                        cmd.Parameters[23].Value = row.IntenInjMales;
                        cmd.Parameters[24].Value = row.IntenInjFemales;
                        cmd.Parameters[25].Value = row.DiabetesMales;
                        cmd.Parameters[26].Value = row.DiabetesFemales;
                        cmd.Parameters[27].Value = row.AIDSMales;
                        cmd.Parameters[28].Value = row.AIDSFemales;
                        cmd.Parameters[29].Value = row.ComDisNoAIDSMales;
                        cmd.Parameters[30].Value = row.ComDisNoAIDSFemales;
                        cmd.Parameters[31].Value = row.DiarrheaMales;
                        cmd.Parameters[32].Value = row.DiarrheaFemales;
                        cmd.Parameters[33].Value = row.MalariaMales;
                        cmd.Parameters[34].Value = row.MalariaFemales;
                        cmd.Parameters[35].Value = row.RespInfMales;
                        cmd.Parameters[36].Value = row.RespInfFemales;
                        cmd.Parameters[37].Value = row.MentalHealthMales;
                        cmd.Parameters[38].Value = row.MentalHealthFemales;
                        cmd.ExecuteNonQuery();
                    }
                }
                trx?.Commit();
            }

        }

        /// <summary>
        /// Writes per-cause factors that have no time dimension. The table is keyed by region and
        /// cohort only, so each region and cohort pair can appear once in total. The column list
        /// has no AIDS or ComDisNoAIDS columns and starts with CohortId rather than RegionId, which
        /// gives thirty parameters.
        /// </summary>
        public void BulkInsert(IEnumerable<MorDetFactors> bulk) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [mor_det_factors] (
                        [CohortId], 
                        [RegionId], 
                        [MortPerMalesComDis],
                        [MortPerFeMalesComDis],
                        [MaligNeoPlasMales],
                        [MaligNeoPlasFemales],
                        [CardioVascMales],
                        [CardioVascFemales],
                        [DigestiveMales],
                        [DigestiveFemales],
                        [RespiratoryMales],
                        [RespiratoryFemales],
                        [OtherG2Males],
                        [OtherG2Females],
                        [RoadTrafficAccMales],
                        [RoadTrafficAccFemales],
                        [OtherunintInjMales],
                        [OtherunintInjFemales],
                        [IntenInjMales],
                        [IntenInjFemales],
                        [DiabetesMales],
                        [DiabetesFemales],
                        [DiarrheaMales],
                        [DiarrheaFemales],
                        [MalariaMales],
                        [MalariaFemales],
                        [RespInfMales],
                        [RespInfFemales],
                        [MentalHealthMales],
                        [MentalHealthFemales]
                    ) VALUES (
                        $CohortId, 
                        $RegionId, 
                        $MortPerMalesComDis,
                        $MortPerFeMalesComDis,
                        $MaligNeoPlasMales,
                        $MaligNeoPlasFemales,
                        $CardioVascMales,
                        $CardioVascFemales,
                        $DigestiveMales,
                        $DigestiveFemales,
                        $RespiratoryMales,
                        $RespiratoryFemales,
                        $OtherG2Males,
                        $OtherG2Females,
                        $RoadTrafficAccMales,
                        $RoadTrafficAccFemales,
                        $OtherunintInjMales,
                        $OtherunintInjFemales,
                        $IntenInjMales,
                        $IntenInjFemales,
                        $DiabetesMales,
                        $DiabetesFemales,
                        $DiarrheaMales,
                        $DiarrheaFemales,
                        $MalariaMales,
                        $MalariaFemales,
                        $RespInfMales,
                        $RespInfFemales,
                        $MentalHealthMales,
                        $MentalHealthFemales
                    );";

                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("MortPerMalesComDis", SqliteType.Real);
                    cmd.AddParameter("MortPerFeMalesComDis", SqliteType.Real);
                    cmd.AddParameter("MaligNeoPlasMales", SqliteType.Real);
                    cmd.AddParameter("MaligNeoPlasFemales", SqliteType.Real);
                    cmd.AddParameter("CardioVascMales", SqliteType.Real);
                    cmd.AddParameter("CardioVascFemales", SqliteType.Real);
                    cmd.AddParameter("DigestiveMales", SqliteType.Real);
                    cmd.AddParameter("DigestiveFemales", SqliteType.Real);
                    cmd.AddParameter("RespiratoryMales", SqliteType.Real);
                    cmd.AddParameter("RespiratoryFemales", SqliteType.Real);
                    cmd.AddParameter("OtherG2Males", SqliteType.Real);
                    cmd.AddParameter("OtherG2Females", SqliteType.Real);
                    cmd.AddParameter("RoadTrafficAccMales", SqliteType.Real);
                    cmd.AddParameter("RoadTrafficAccFemales", SqliteType.Real);
                    cmd.AddParameter("OtherunintInjMales", SqliteType.Real);
                    cmd.AddParameter("OtherunintInjFemales", SqliteType.Real);
                    cmd.AddParameter("IntenInjMales", SqliteType.Real);
                    cmd.AddParameter("IntenInjFemales", SqliteType.Real);
                    cmd.AddParameter("DiabetesMales", SqliteType.Real);
                    cmd.AddParameter("DiabetesFemales", SqliteType.Real);
                    cmd.AddParameter("DiarrheaMales", SqliteType.Real);
                    cmd.AddParameter("DiarrheaFemales", SqliteType.Real);
                    cmd.AddParameter("MalariaMales", SqliteType.Real);
                    cmd.AddParameter("MalariaFemales", SqliteType.Real);
                    cmd.AddParameter("RespInfMales", SqliteType.Real);
                    cmd.AddParameter("RespInfFemales", SqliteType.Real);
                    cmd.AddParameter("MentalHealthMales", SqliteType.Real);
                    cmd.AddParameter("MentalHealthFemales", SqliteType.Real);
                    cmd.Prepare();
                    // Parameter 0 here is CohortId and parameter 1 is RegionId, the reverse of the
                    // key order in the tables that carry a time dimension.
                    foreach (MorDetFactors row in bulk) {
                        cmd.Parameters[0].Value = row.CohortId;
                        cmd.Parameters[1].Value = row.RegionId;
                        cmd.Parameters[2].Value = row.MortPerMalesComDis;
                        cmd.Parameters[3].Value = row.MortPerFeMalesComDis;
                        cmd.Parameters[4].Value = row.MaligNeoPlasMales;
                        cmd.Parameters[5].Value = row.MaligNeoPlasFemales;
                        cmd.Parameters[6].Value = row.CardioVascMales;
                        cmd.Parameters[7].Value = row.CardioVascFemales;
                        cmd.Parameters[8].Value = row.DigestiveMales;
                        cmd.Parameters[9].Value = row.DigestiveFemales;
                        cmd.Parameters[10].Value = row.RespiratoryMales;
                        cmd.Parameters[11].Value = row.RespiratoryFemales;
                        cmd.Parameters[12].Value = row.OtherG2Males;
                        cmd.Parameters[13].Value = row.OtherG2Females;
                        cmd.Parameters[14].Value = row.RoadTrafficAccMales;
                        cmd.Parameters[15].Value = row.RoadTrafficAccFemales;
                        cmd.Parameters[16].Value = row.OtherunintInjMales;
                        cmd.Parameters[17].Value = row.OtherunintInjFemales;
                        cmd.Parameters[18].Value = row.IntenInjMales;
                        cmd.Parameters[19].Value = row.IntenInjFemales;
                        cmd.Parameters[20].Value = row.DiabetesMales;
                        cmd.Parameters[21].Value = row.DiabetesFemales;
                        cmd.Parameters[22].Value = row.DiarrheaMales;
                        cmd.Parameters[23].Value = row.DiarrheaFemales;
                        cmd.Parameters[24].Value = row.MalariaMales;
                        cmd.Parameters[25].Value = row.MalariaFemales;
                        cmd.Parameters[26].Value = row.RespInfMales;
                        cmd.Parameters[27].Value = row.RespInfFemales;
                        cmd.Parameters[28].Value = row.MentalHealthMales;
                        cmd.Parameters[29].Value = row.MentalHealthFemales;
                        cmd.ExecuteNonQuery();
                    }
                }
                trx?.Commit();
            }

        }

        /// <summary>
        /// Writes one male and one female normalising value per region and cohort, with no time
        /// column. Like mor_det_factors, a pair that is already present is rejected by the key.
        /// </summary>
        public void BulkInsert(IEnumerable<MorDetNormFactors> bulk) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [mor_det_norm_factors] (
                        [CohortId],
                        [RegionId],
                        [Males],
                        [Females]
                    ) VALUES (
                        $CohortId, 
                        $RegionId, 
                        $Males,
                        $Females
                    );";

                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("Males", SqliteType.Real);
                    cmd.AddParameter("Females", SqliteType.Real);
                    cmd.Prepare();
                    foreach (MorDetNormFactors row in bulk) {
                        cmd.Parameters[0].Value = row.CohortId;
                        cmd.Parameters[1].Value = row.RegionId;
                        cmd.Parameters[2].Value = row.Males;
                        cmd.Parameters[3].Value = row.Females;
                        cmd.ExecuteNonQuery();
                    }
                }
                trx?.Commit();
            }
        }

        /// <summary>
        /// Copies stunting rows keyed by Years, NCohorts and Region. The values are bound straight
        /// from the row properties of the same names.
        /// </summary>
        public void BulkInsert(IEnumerable<StuntingByAge> bulk) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [StuntingByAge] (
                        [Years],
                        [NCohorts],
                        [Region],
                        [StuntingMales],
                        [StuntingFemales]
                    ) VALUES (
                        $Years,
                        $NCohorts,
                        $Region,
                        $StuntingMales,
                        $StuntingFemales
                    );";

                    cmd.AddParameter("Years", SqliteType.Integer);
                    cmd.AddParameter("NCohorts", SqliteType.Integer);
                    cmd.AddParameter("Region", SqliteType.Real);
                    cmd.AddParameter("StuntingMales", SqliteType.Real);
                    cmd.AddParameter("StuntingFemales", SqliteType.Real);
                    cmd.Prepare();
                    foreach (StuntingByAge row in bulk) {
                        cmd.Parameters[0].Value = row.Years;
                        cmd.Parameters[1].Value = row.NCohorts;
                        cmd.Parameters[2].Value = row.Region;
                        cmd.Parameters[3].Value = row.StuntingMales;
                        cmd.Parameters[4].Value = row.StuntingFemales;
                        cmd.ExecuteNonQuery();
                    }
                }
                trx?.Commit();
            }
        }

        /// <summary>
        /// Copies graduate rows with a male and a female value each for the primary, secondary and
        /// tertiary levels. Any capping or population scaling happens only in BulkInsertEdGrads,
        /// not in this overload.
        /// </summary>
        public void BulkInsert(IEnumerable<EdnGradsBaseCase> bulk) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [EdnGradsBaseCase] (
                        [TimeId],
                        [RegionId],
                        [CohortId],
                        [PriGradMales],
                        [PriGradFemales],
                        [SecGradMales],
                        [SecGradFemales],
                        [TerGradMales],
                        [TerGradFemales]
                    ) VALUES (
                        $TimeId,
                        $RegionId,
                        $CohortId,
                        $PriGradMales,
                        $PriGradFemales,
                        $SecGradMales,
                        $SecGradFemales,
                        $TerGradMales,
                        $TerGradFemales
                    );";

                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("PriGradMales", SqliteType.Real);
                    cmd.AddParameter("PriGradFemales", SqliteType.Real);
                    cmd.AddParameter("SecGradMales", SqliteType.Real);
                    cmd.AddParameter("SecGradFemales", SqliteType.Real);
                    cmd.AddParameter("TerGradMales", SqliteType.Real);
                    cmd.AddParameter("TerGradFemales", SqliteType.Real);
                    cmd.Prepare();
                    foreach (EdnGradsBaseCase row in bulk) {
                        cmd.Parameters[0].Value = row.TimeId;
                        cmd.Parameters[1].Value = row.RegionId;
                        cmd.Parameters[2].Value = row.CohortId;
                        cmd.Parameters[3].Value = row.PriGradMales;
                        cmd.Parameters[4].Value = row.PriGradFemales;
                        cmd.Parameters[5].Value = row.SecGradMales;
                        cmd.Parameters[6].Value = row.SecGradFemales;
                        cmd.Parameters[7].Value = row.TerGradMales;
                        cmd.Parameters[8].Value = row.TerGradFemales;
                        cmd.ExecuteNonQuery();
                    }
                }
                trx?.Commit();
            }

        }

        /// <summary>
        /// Unlike BulkInsertEdYrs25, this overload also writes the EdnYears25Total column, taking
        /// it from the row.
        /// </summary>
        public void BulkInsert(IEnumerable<EdnYears25BaseCase> bulk) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [EdnYears25BaseCase] (
                        [TimeId],
                        [RegionId],
                        [CohortId],
                        [EdnYears25Males],
                        [EdnYears25Females],
                        [EdnYears25Total]
                    ) VALUES (
                        $TimeId,
                        $RegionId,
                        $CohortId,
                        $EdnYears25Males,
                        $EdnYears25Females,
                        $EdnYears25Total
                    );";

                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("EdnYears25Males", SqliteType.Real);
                    cmd.AddParameter("EdnYears25Females", SqliteType.Real);
                    cmd.AddParameter("EdnYears25Total", SqliteType.Real);
                    cmd.Prepare();
                    foreach (EdnYears25BaseCase row in bulk) {
                        cmd.Parameters[0].Value = row.TimeId;
                        cmd.Parameters[1].Value = row.RegionId;
                        cmd.Parameters[2].Value = row.CohortId;
                        cmd.Parameters[3].Value = row.EdnYears25Males;
                        cmd.Parameters[4].Value = row.EdnYears25Females;
                        cmd.Parameters[5].Value = row.EdnYears25Total;
                        cmd.ExecuteNonQuery();
                    }
                }
                trx?.Commit();
            }

        }

        /// <summary>
        /// Writes the EdnYears15Total column as well. That total is nullable on the row, so it is
        /// the one value in this file that needs explicit NULL handling.
        /// </summary>
        public void BulkInsert(IEnumerable<EdnYears15BaseCase> bulk) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [EdnYears15BaseCase] (
                        [TimeId],
                        [RegionId],
                        [CohortId],
                        [EdnYears15Males],
                        [EdnYears15Females],
                        [EdnYears15Total]
                    ) VALUES (
                        $TimeId,
                        $RegionId,
                        $CohortId,
                        $EdnYears15Males,
                        $EdnYears15Females,
                        $EdnYears15Total
                    );";

                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("EdnYears15Males", SqliteType.Real);
                    cmd.AddParameter("EdnYears15Females", SqliteType.Real);
                    cmd.AddParameter("EdnYears15Total", SqliteType.Real);
                    cmd.Prepare();
                    foreach (EdnYears15BaseCase row in bulk) {
                        cmd.Parameters[0].Value = row.TimeId;
                        cmd.Parameters[1].Value = row.RegionId;
                        cmd.Parameters[2].Value = row.CohortId;
                        cmd.Parameters[3].Value = row.EdnYears15Males;
                        cmd.Parameters[4].Value = row.EdnYears15Females;
                        // A missing total is bound as DBNull.Value, which is how ADO.NET passes
                        // SQL NULL. The other branch binds the boxed double.
                        if (row.EdnYears15Total.HasValue) {
                            cmd.Parameters[5].Value = row.EdnYears15Total;
                        } else {
                            cmd.Parameters[5].Value = DBNull.Value;
                        }
                        cmd.ExecuteNonQuery();
                    }
                }
                trx?.Commit();
            }
        }

        /// <summary>
        /// Copies proximate-driver rows one to one. The BulkInsertHLProxDrivers methods below build
        /// the same kind of row directly from arrays.
        /// </summary>
        public void BulkInsert(IEnumerable<HLPROXIMATEDRIVERS> bulk) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [HLPROXIMATEDRIVERS] (
                        [VarName],
                        [Year],
                        [Region],
                        [Dim2],
                        [Dim3],
                        [DistalFormVal]
                    ) VALUES (
                        $VarName,
                        $Year,
                        $Region,
                        $Dim2,
                        $Dim3,
                        $DistalFormVal
                    );";

                    cmd.AddParameter("VarName", SqliteType.Integer);
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Region", SqliteType.Integer);
                    cmd.AddParameter("Dim2", SqliteType.Integer);
                    cmd.AddParameter("Dim3", SqliteType.Integer);
                    cmd.AddParameter("DistalFormVal", SqliteType.Real);
                    cmd.Prepare();
                    foreach (HLPROXIMATEDRIVERS row in bulk) {
                        cmd.Parameters[0].Value = row.VarName;
                        cmd.Parameters[1].Value = row.Year;
                        cmd.Parameters[2].Value = row.Region;
                        cmd.Parameters[3].Value = row.Dim2;
                        cmd.Parameters[4].Value = row.Dim3;
                        cmd.Parameters[5].Value = row.DistalFormVal;
                        cmd.ExecuteNonQuery();
                    }
                }
                trx?.Commit();
            }
        }

        /// <summary>
        /// Writes one time step of a population array indexed [cohort, region, gender]. The first
        /// index runs 0..NCohorts, the second 1..NR, and the third uses 1 for males and 2 for
        /// females. For example, NR = 3 and NCohorts = 21 give 3 × 22 = 66 rows, all with the given
        /// TimeId. The array must therefore be at least [NCohorts + 1, NR + 1, 3].
        /// </summary>
        public void BulkInsertPop(double[,,] bulk, int NCohorts, int NR, int TimeId) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [pop_base_case] (
                        [TimeId],
                        [RegionId],
                        [CohortId],
                        [PopulationMales],
                        [PopulationFemales]
                    ) VALUES (
                        $TimeId,
                        $RegionId, 
                        $CohortId, 
                        $PopulationMales,
                        $PopulationFemales
                    );";

                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("PopulationMales", SqliteType.Real);
                    cmd.AddParameter("PopulationFemales", SqliteType.Real);
                    cmd.Prepare();
                    // Regions start at 1, so slot 0 of the region index is never read. Cohorts
                    // include both 0 and NCohorts, matching cohort buckets that start at Seq 0.
                    // Rows are inserted region by region, with all cohorts of a region together.
                    for (int r = 1; r <= NR; r++) {
                        for (int h = 0; h <= NCohorts; h++) {
                            // TimeId is the same for every row but is rebound each time along with
                            // the other parameters, which keeps every parameter set before each
                            // execution.
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = r;
                            cmd.Parameters[2].Value = h;
                            // Gender slot 1 goes to the male column and slot 2 to the female
                            // column, matching the gender buckets seeded as 1 Male and 2 Female.
                            cmd.Parameters[3].Value = bulk[h, r, 1];
                            cmd.Parameters[4].Value = bulk[h, r, 2];
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                trx?.Commit();
            }
        }

        /// <summary>
        /// Removes population rows for a range of time ids, typically before a run writes them
        /// again, since the key would reject the same rows. In historic mode the range is
        /// half-open: FirstYear = 5 and LastYear = 8 delete TimeId 5, 6 and 7. Otherwise every row
        /// from FirstYear onward is deleted and LastYear is ignored.
        /// </summary>
        public void BulkDeletePop(int FirstYear, int LastYear, bool HistoricMode) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    if (HistoricMode) {
                        // Both placeholders are named after TimeId, but they hold year bounds
                        // supplied by the caller, compared directly with the stored TimeId values.
                        cmd.CommandText = @"DELETE FROM [pop_base_case] WHERE [TimeId] >= $TimeId AND [TimeId] < $TimeId2";
                    } else {
                        cmd.CommandText = @"DELETE FROM [pop_base_case] WHERE [TimeId] >= $TimeId";
                    }

                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    // The second parameter exists only in historic mode, which matches the second
                    // placeholder appearing only in that SQL text. For the same reason
                    // Parameters[1] is set only in that mode.
                    if(HistoricMode) cmd.AddParameter("TimeId2", SqliteType.Integer);
                    cmd.Prepare();
                    
                    cmd.Parameters[0].Value = FirstYear;
                    if (HistoricMode) cmd.Parameters[1].Value = LastYear;
                    // Runs once as a single statement, not per row. Deleting zero rows is not an
                    // error.
                    cmd.ExecuteNonQuery();
                }
                trx?.Commit();
            }
        }

        /// <summary>
        /// Fertility has no gender dimension, so the array is two-dimensional, indexed [cohort,
        /// region]. The loops and row count match BulkInsertPop.
        /// </summary>
        public void BulkInsertFer(double[,] bulk, int NCohorts, int NR, int TimeId) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [fer_base_case] (
                        [TimeId],
                        [RegionId],
                        [CohortId],
                        [Fertility]
                    ) VALUES (
                        $TimeId,
                        $RegionId, 
                        $CohortId, 
                        $Fertility
                    );";

                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("Fertility", SqliteType.Real);
                    cmd.Prepare();
                    for (int r = 1; r <= NR; r++) {
                        for (int h = 0; h <= NCohorts; h++) {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = r;
                            cmd.Parameters[2].Value = h;
                            cmd.Parameters[3].Value = bulk[h, r];
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                trx?.Commit();
            }

        }

        /// <summary>
        /// Stores mortality values from a [cohort, region, gender] array as they are, using the
        /// same loops and index layout as BulkInsertPop.
        /// </summary>
        public void BulkInsertMor(double[,,] bulk, int NCohorts, int NR, int TimeId) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [mor_base_case] (
                        [TimeId],
                        [RegionId],
                        [CohortId],
                        [MortalityMales],
                        [MortalityFemales]
                    ) VALUES (
                        $TimeId,
                        $RegionId, 
                        $CohortId, 
                        $MortalityMales,
                        $MortalityFemales
                    );";

                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("MortalityMales", SqliteType.Real);
                    cmd.AddParameter("MortalityFemales", SqliteType.Real);
                    cmd.Prepare();
                    for (int r = 1; r <= NR; r++) {
                        for (int h = 0; h <= NCohorts; h++) {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = r;
                            cmd.Parameters[2].Value = h;
                            cmd.Parameters[3].Value = bulk[h, r, 1];
                            cmd.Parameters[4].Value = bulk[h, r, 2];
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                trx?.Commit();
            }
        }

        /// <summary>
        /// Stores mortality as a rate per thousand by dividing deaths in bulk by population in
        /// bulkP for the same cohort, region and gender. For example, 5 deaths over a population of
        /// 2000 are stored as 5 / 2000 × 1000 = 2.5. Both arrays must share the [cohort, region,
        /// gender] layout.
        /// </summary>
        public void BulkInsertMor(double[,,] bulk, double[,,] bulkP, int NCohorts, int NR, int TimeId) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [mor_base_case] (
                        [TimeId],
                        [RegionId],
                        [CohortId],
                        [MortalityMales],
                        [MortalityFemales]
                    ) VALUES (
                        $TimeId,
                        $RegionId, 
                        $CohortId, 
                        $MortalityMales,
                        $MortalityFemales
                    );";

                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("MortalityMales", SqliteType.Real);
                    cmd.AddParameter("MortalityFemales", SqliteType.Real);
                    cmd.Prepare();
                    for (int r = 1; r <= NR; r++) {
                        for (int h = 0; h <= NCohorts; h++) {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = r;
                            cmd.Parameters[2].Value = h;
                            // A population of zero or less would make the rate undefined or
                            // meaningless, so that gender's column is stored as NULL. The other
                            // gender's value is still computed on its own.
                            if (bulkP[h, r, 1] > 0) {
                                cmd.Parameters[3].Value = bulk[h, r, 1] / bulkP[h, r, 1] * 1000;
                            } else {
                                cmd.Parameters[3].Value = DBNull.Value;
                            }
                            if (bulkP[h, r, 2] > 0) {
                                cmd.Parameters[4].Value = bulk[h, r, 2] / bulkP[h, r, 2] * 1000;
                            } else {
                                cmd.Parameters[4].Value = DBNull.Value;
                            }
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                trx?.Commit();
            }
        }

        /// <summary>
        /// Turns graduation percentages into counts. bulk, bulk2 and bulk3 hold the primary,
        /// secondary and tertiary percentages by [cohort, region, gender]. Each is multiplied by
        /// the matching population in bulkP and divided by 100. With a primary value of 80 and a
        /// population of 500, the stored count is 80 × 500 / 100 = 400.
        /// </summary>
        public void BulkInsertEdGrads(float[,,] bulk, float[,,] bulk2, float[,,] bulk3, double[,,] bulkP, int NCohorts, int NR, int TimeId) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [EdnGradsBaseCase] (
                        [TimeId],
                        [RegionId],
                        [CohortId],
                        [PriGradMales],
                        [PriGradFemales],
                        [SecGradMales],
                        [SecGradFemales],
                        [TerGradMales],
                        [TerGradFemales]
                    ) VALUES (
                        $TimeId,
                        $RegionId,
                        $CohortId,
                        $PriGradMales,
                        $PriGradFemales,
                        $SecGradMales,
                        $SecGradFemales,
                        $TerGradMales,
                        $TerGradFemales
                    );";
                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("PriGradMales", SqliteType.Real);
                    cmd.AddParameter("PriGradFemales", SqliteType.Real);
                    cmd.AddParameter("SecGradMales", SqliteType.Real);
                    cmd.AddParameter("SecGradFemales", SqliteType.Real);
                    cmd.AddParameter("TerGradMales", SqliteType.Real);
                    cmd.AddParameter("TerGradFemales", SqliteType.Real);
                    cmd.Prepare();
                    for (int r = 1; r <= NR; r++) {
                        for (int h = 0; h <= NCohorts; h++) {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = r;
                            cmd.Parameters[2].Value = h;
                            // Primary percentages above 100 are capped at 100 before scaling, so a
                            // value of 120 with a population of 500 stores 500, never more than
                            // the population. Secondary and tertiary values are not capped. The
                            // float is widened to double by the multiplication with bulkP.
                            cmd.Parameters[3].Value = (bulk[h, r, 1] > 100 ? 100.0F : bulk[h, r, 1]) * bulkP[h, r, 1] / 100;
                            cmd.Parameters[4].Value = (bulk[h, r, 2] > 100 ? 100.0F : bulk[h, r, 2]) * bulkP[h, r, 2] / 100;
                            // For cohort 3 the secondary share is forced to 0, whatever bulk2
                            // holds for that cohort.
                            cmd.Parameters[5].Value = (h == 3 ? 0F : bulk2[h, r, 1]) * bulkP[h, r, 1] / 100;
                            cmd.Parameters[6].Value = (h == 3 ? 0F : bulk2[h, r, 2]) * bulkP[h, r, 2] / 100;
                            // For cohort 4 the tertiary share is forced to 0, whatever bulk3 holds
                            // for that cohort.
                            cmd.Parameters[7].Value = (h == 4 ? 0F : bulk3[h, r, 1]) * bulkP[h, r, 1] / 100;
                            cmd.Parameters[8].Value = (h == 4 ? 0F : bulk3[h, r, 2]) * bulkP[h, r, 2] / 100;
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                trx?.Commit();
            }

        }

        /// <summary>
        /// Writes only the male and female years of education for the given time step.
        /// EdnYears15Total is left out of the column list, so these rows get that column's default.
        /// The float values are bound as stored in the array.
        /// </summary>
        public void BulkInsertEdYrs15(float[,,] bulk, int NCohorts, int NR, int TimeId) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [EdnYears15BaseCase] (
                        [TimeId],
                        [RegionId],
                        [CohortId],
                        [EdnYears15Males],
                        [EdnYears15Females]
                    ) VALUES (
                        $TimeId,
                        $RegionId,
                        $CohortId,
                        $EdnYears15Males,
                        $EdnYears15Females
                    );";

                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("EdnYears15Males", SqliteType.Real);
                    cmd.AddParameter("EdnYears15Females", SqliteType.Real);
                    cmd.Prepare();
                    for (int r = 1; r <= NR; r++) {
                        for (int h = 0; h <= NCohorts; h++) {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = r;
                            cmd.Parameters[2].Value = h;
                            cmd.Parameters[3].Value = bulk[h, r, 1];
                            cmd.Parameters[4].Value = bulk[h, r, 2];
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                trx?.Commit();
            }

        }

        /// <summary>
        /// Same as BulkInsertEdYrs15 but for EdnYears25BaseCase. The total column is again left
        /// out, so it gets its default.
        /// </summary>
        public void BulkInsertEdYrs25(float[,,] bulk, int NCohorts, int NR, int TimeId) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [EdnYears25BaseCase] (
                        [TimeId],
                        [RegionId],
                        [CohortId],
                        [EdnYears25Males],
                        [EdnYears25Females]
                    ) VALUES (
                        $TimeId,
                        $RegionId,
                        $CohortId,
                        $EdnYears25Males,
                        $EdnYears25Females
                    );";

                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("EdnYears25Males", SqliteType.Real);
                    cmd.AddParameter("EdnYears25Females", SqliteType.Real);
                    cmd.Prepare();
                    for (int r = 1; r <= NR; r++) {
                        for (int h = 0; h <= NCohorts; h++) {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = r;
                            cmd.Parameters[2].Value = h;
                            cmd.Parameters[3].Value = bulk[h, r, 1];
                            cmd.Parameters[4].Value = bulk[h, r, 2];
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                trx?.Commit();
            }

        }

        /// <summary>
        /// Builds detailed mortality rows from two [cohort, region, slot] arrays. bulk holds
        /// per-cause values in male and female pairs: slots 1–2 go to ComDisNoAIDS, 3–20 to the
        /// noncommunicable and injury causes, 21–22 to AIDS, 23–28 to diarrhea, malaria and
        /// respiratory infection, and 29–30 to mental health. bulkC supplies the noncommunicable
        /// and injury totals in slots 3–6.
        /// </summary>
        public void BulkInsertMorDet(double[,,] bulk, double[,,] bulkC, int NCohorts, int NR, int TimeId) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [mor_det_base_case] (
                        [TimeId],
                        [RegionId], 
                        [CohortId], 
                        [MortPerMalesComDis],
                        [MortPerFeMalesComDis],
                        [MortPerMalesNonComDis],
                        [MortPerFeMalesNonComDis],
                        [MortPerMalesInjuries],
                        [MortPerFeMalesInjuries],
                        [MaligNeoPlasMales],
                        [MaligNeoPlasFemales],
                        [CardioVascMales],
                        [CardioVascFemales],
                        [DigestiveMales],
                        [DigestiveFemales],
                        [RespiratoryMales],
                        [RespiratoryFemales],
                        [OtherG2Males],
                        [OtherG2Females],
                        [RoadTrafficAccMales],
                        [RoadTrafficAccFemales],
                        [OtherunintInjMales],
                        [OtherunintInjFemales],
                        [IntenInjMales],
                        [IntenInjFemales],
                        [DiabetesMales],
                        [DiabetesFemales],
                        [AIDSMales],
                        [AIDSFemales],
                        [ComDisNoAIDSMales],
                        [ComDisNoAIDSFemales],
                        [DiarrheaMales],
                        [DiarrheaFemales],
                        [MalariaMales],
                        [MalariaFemales],
                        [RespInfMales],
                        [RespInfFemales],
                        [MentalHealthMales],
                        [MentalHealthFemales]
                    ) VALUES (
                        $TimeId,
                        $RegionId, 
                        $CohortId, 
                        $MortPerMalesComDis,
                        $MortPerFeMalesComDis,
                        $MortPerMalesNonComDis,
                        $MortPerFeMalesNonComDis,
                        $MortPerMalesInjuries,
                        $MortPerFeMalesInjuries,
                        $MaligNeoPlasMales,
                        $MaligNeoPlasFemales,
                        $CardioVascMales,
                        $CardioVascFemales,
                        $DigestiveMales,
                        $DigestiveFemales,
                        $RespiratoryMales,
                        $RespiratoryFemales,
                        $OtherG2Males,
                        $OtherG2Females,
                        $RoadTrafficAccMales,
                        $RoadTrafficAccFemales,
                        $OtherunintInjMales,
                        $OtherunintInjFemales,
                        $IntenInjMales,
                        $IntenInjFemales,
                        $DiabetesMales,
                        $DiabetesFemales,
                        $AIDSMales,
                        $AIDSFemales,
                        $ComDisNoAIDSMales,
                        $ComDisNoAIDSFemales,
                        $DiarrheaMales,
                        $DiarrheaFemales,
                        $MalariaMales,
                        $MalariaFemales,
                        $RespInfMales,
                        $RespInfFemales,
                        $MentalHealthMales,
                        $MentalHealthFemales
                    );";

                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("MortPerMalesComDis", SqliteType.Real);
                    cmd.AddParameter("MortPerFeMalesComDis", SqliteType.Real);
                    cmd.AddParameter("MortPerMalesNonComDis", SqliteType.Real);
                    cmd.AddParameter("MortPerFeMalesNonComDis", SqliteType.Real);
                    cmd.AddParameter("MortPerMalesInjuries", SqliteType.Real);
                    cmd.AddParameter("MortPerFeMalesInjuries", SqliteType.Real);
                    cmd.AddParameter("MaligNeoPlasMales", SqliteType.Real);
                    cmd.AddParameter("MaligNeoPlasFemales", SqliteType.Real);
                    cmd.AddParameter("CardioVascMales", SqliteType.Real);
                    cmd.AddParameter("CardioVascFemales", SqliteType.Real);
                    cmd.AddParameter("DigestiveMales", SqliteType.Real);
                    cmd.AddParameter("DigestiveFemales", SqliteType.Real);
                    cmd.AddParameter("RespiratoryMales", SqliteType.Real);
                    cmd.AddParameter("RespiratoryFemales", SqliteType.Real);
                    cmd.AddParameter("OtherG2Males", SqliteType.Real);
                    cmd.AddParameter("OtherG2Females", SqliteType.Real);
                    cmd.AddParameter("RoadTrafficAccMales", SqliteType.Real);
                    cmd.AddParameter("RoadTrafficAccFemales", SqliteType.Real);
                    cmd.AddParameter("OtherunintInjMales", SqliteType.Real);
                    cmd.AddParameter("OtherunintInjFemales", SqliteType.Real);
                    cmd.AddParameter("IntenInjMales", SqliteType.Real);
                    cmd.AddParameter("IntenInjFemales", SqliteType.Real);
                    cmd.AddParameter("DiabetesMales", SqliteType.Real);
                    cmd.AddParameter("DiabetesFemales", SqliteType.Real);
                    cmd.AddParameter("AIDSMales", SqliteType.Real);
                    cmd.AddParameter("AIDSFemales", SqliteType.Real);
                    cmd.AddParameter("ComDisNoAIDSMales", SqliteType.Real);
                    cmd.AddParameter("ComDisNoAIDSFemales", SqliteType.Real);
                    cmd.AddParameter("DiarrheaMales", SqliteType.Real);
                    cmd.AddParameter("DiarrheaFemales", SqliteType.Real);
                    cmd.AddParameter("MalariaMales", SqliteType.Real);
                    cmd.AddParameter("MalariaFemales", SqliteType.Real);
                    cmd.AddParameter("RespInfMales", SqliteType.Real);
                    cmd.AddParameter("RespInfFemales", SqliteType.Real);
                    cmd.AddParameter("MentalHealthMales", SqliteType.Real);
                    cmd.AddParameter("MentalHealthFemales", SqliteType.Real);
                    cmd.Prepare();
                    for (int r = 1; r <= NR; r++) {
                        for (int h = 0; h <= NCohorts; h++) {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = r;
                            cmd.Parameters[2].Value = h;
                            // The communicable total is summed from five causes: ComDisNoAIDS
                            // (slot 1), AIDS (21), diarrhea (23), malaria (25) and respiratory
                            // infection (27). With values 2, 1, 0.5, 0.3 and 0.2, the stored male
                            // total is 4.0. The female line uses the matching even slots.
                            cmd.Parameters[3].Value = bulk[h, r, 1] + bulk[h, r, 21] + bulk[h, r, 23] + bulk[h, r, 25] + bulk[h, r, 27];
                            cmd.Parameters[4].Value = bulk[h, r, 2] + bulk[h, r, 22] + bulk[h, r, 24] + bulk[h, r, 26] + bulk[h, r, 28];
                            // The noncommunicable and injury totals are not summed here. They are
                            // copied from bulkC slots 3 to 6, so they agree with the cause columns
                            // only if the caller filled bulkC that way.
                            cmd.Parameters[5].Value = bulkC[h, r, 3];
                            cmd.Parameters[6].Value = bulkC[h, r, 4];
                            cmd.Parameters[7].Value = bulkC[h, r, 5];
                            cmd.Parameters[8].Value = bulkC[h, r, 6];
                            cmd.Parameters[9].Value = bulk[h, r, 3];
                            cmd.Parameters[10].Value = bulk[h, r, 4];
                            cmd.Parameters[11].Value = bulk[h, r, 5];
                            cmd.Parameters[12].Value = bulk[h, r, 6];
                            cmd.Parameters[13].Value = bulk[h, r, 7];
                            cmd.Parameters[14].Value = bulk[h, r, 8];
                            cmd.Parameters[15].Value = bulk[h, r, 9];
                            cmd.Parameters[16].Value = bulk[h, r, 10];
                            cmd.Parameters[17].Value = bulk[h, r, 11];
                            cmd.Parameters[18].Value = bulk[h, r, 12];
                            cmd.Parameters[19].Value = bulk[h, r, 13];
                            cmd.Parameters[20].Value = bulk[h, r, 14];
                            cmd.Parameters[21].Value = bulk[h, r, 15];
                            cmd.Parameters[22].Value = bulk[h, r, 16];
                            cmd.Parameters[23].Value = bulk[h, r, 17];
                            cmd.Parameters[24].Value = bulk[h, r, 18];
                            cmd.Parameters[25].Value = bulk[h, r, 19];
                            cmd.Parameters[26].Value = bulk[h, r, 20];
                            // Slots 21 and 22 appear twice, once inside the communicable total and
                            // again as the AIDS columns.
                            cmd.Parameters[27].Value = bulk[h, r, 21];
                            cmd.Parameters[28].Value = bulk[h, r, 22];
                            // Slots 1 and 2 go to ComDisNoAIDS, so the communicable total above
                            // equals ComDisNoAIDS plus AIDS plus diarrhea, malaria and respiratory
                            // infection.
                            cmd.Parameters[29].Value = bulk[h, r, 1];
                            cmd.Parameters[30].Value = bulk[h, r, 2];
                            cmd.Parameters[31].Value = bulk[h, r, 23];
                            cmd.Parameters[32].Value = bulk[h, r, 24];
                            cmd.Parameters[33].Value = bulk[h, r, 25];
                            cmd.Parameters[34].Value = bulk[h, r, 26];
                            cmd.Parameters[35].Value = bulk[h, r, 27];
                            cmd.Parameters[36].Value = bulk[h, r, 28];
                            // Slots 29 and 30 are the last ones read, so bulk needs a third
                            // dimension of at least 31.
                            cmd.Parameters[37].Value = bulk[h, r, 29];
                            cmd.Parameters[38].Value = bulk[h, r, 30];
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                trx?.Commit();
            }
        }

        /// <summary>
        /// Same slot layout as BulkInsertMorbDet's counterpart BulkInsertMorDet, but all three
        /// group totals are summed from bulk itself, so no second array is needed.
        /// </summary>
        public void BulkInsertMorbDet(double[,,] bulk, int NCohorts, int NR, int TimeId) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [morb_det_base_case] (
                        [TimeId],
                        [RegionId], 
                        [CohortId], 
                        [MorbPerMalesComDis],
                        [MorbPerFeMalesComDis],
                        [MorbPerMalesNonComDis],
                        [MorbPerFeMalesNonComDis],
                        [MorbPerMalesInjuries],
                        [MorbPerFeMalesInjuries],
                        [MaligNeoPlasMales],
                        [MaligNeoPlasFemales],
                        [CardioVascMales],
                        [CardioVascFemales],
                        [DigestiveMales],
                        [DigestiveFemales],
                        [RespiratoryMales],
                        [RespiratoryFemales],
                        [OtherG2Males],
                        [OtherG2Females],
                        [RoadTrafficAccMales],
                        [RoadTrafficAccFemales],
                        [OtherunintInjMales],
                        [OtherunintInjFemales],
                        [IntenInjMales],
                        [IntenInjFemales],
                        [DiabetesMales],
                        [DiabetesFemales],
                        [AIDSMales],
                        [AIDSFemales],
                        [ComDisNoAIDSMales],
                        [ComDisNoAIDSFemales],
                        [DiarrheaMales],
                        [DiarrheaFemales],
                        [MalariaMales],
                        [MalariaFemales],
                        [RespInfMales],
                        [RespInfFemales],
                        [MentalHealthMales],
                        [MentalHealthFemales]
                    ) VALUES (
                        $TimeId,
                        $RegionId, 
                        $CohortId, 
                        $MorbPerMalesComDis,
                        $MorbPerFeMalesComDis,
                        $MorbPerMalesNonComDis,
                        $MorbPerFeMalesNonComDis,
                        $MorbPerMalesInjuries,
                        $MorbPerFeMalesInjuries,
                        $MaligNeoPlasMales,
                        $MaligNeoPlasFemales,
                        $CardioVascMales,
                        $CardioVascFemales,
                        $DigestiveMales,
                        $DigestiveFemales,
                        $RespiratoryMales,
                        $RespiratoryFemales,
                        $OtherG2Males,
                        $OtherG2Females,
                        $RoadTrafficAccMales,
                        $RoadTrafficAccFemales,
                        $OtherunintInjMales,
                        $OtherunintInjFemales,
                        $IntenInjMales,
                        $IntenInjFemales,
                        $DiabetesMales,
                        $DiabetesFemales,
                        $AIDSMales,
                        $AIDSFemales,
                        $ComDisNoAIDSMales,
                        $ComDisNoAIDSFemales,
                        $DiarrheaMales,
                        $DiarrheaFemales,
                        $MalariaMales,
                        $MalariaFemales,
                        $RespInfMales,
                        $RespInfFemales,
                        $MentalHealthMales,
                        $MentalHealthFemales
                    );";

                    cmd.AddParameter("TimeId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("MorbPerMalesComDis", SqliteType.Real);
                    cmd.AddParameter("MorbPerFeMalesComDis", SqliteType.Real);
                    cmd.AddParameter("MorbPerMalesNonComDis", SqliteType.Real);
                    cmd.AddParameter("MorbPerFeMalesNonComDis", SqliteType.Real);
                    cmd.AddParameter("MorbPerMalesInjuries", SqliteType.Real);
                    cmd.AddParameter("MorbPerFeMalesInjuries", SqliteType.Real);
                    cmd.AddParameter("MaligNeoPlasMales", SqliteType.Real);
                    cmd.AddParameter("MaligNeoPlasFemales", SqliteType.Real);
                    cmd.AddParameter("CardioVascMales", SqliteType.Real);
                    cmd.AddParameter("CardioVascFemales", SqliteType.Real);
                    cmd.AddParameter("DigestiveMales", SqliteType.Real);
                    cmd.AddParameter("DigestiveFemales", SqliteType.Real);
                    cmd.AddParameter("RespiratoryMales", SqliteType.Real);
                    cmd.AddParameter("RespiratoryFemales", SqliteType.Real);
                    cmd.AddParameter("OtherG2Males", SqliteType.Real);
                    cmd.AddParameter("OtherG2Females", SqliteType.Real);
                    cmd.AddParameter("RoadTrafficAccMales", SqliteType.Real);
                    cmd.AddParameter("RoadTrafficAccFemales", SqliteType.Real);
                    cmd.AddParameter("OtherunintInjMales", SqliteType.Real);
                    cmd.AddParameter("OtherunintInjFemales", SqliteType.Real);
                    cmd.AddParameter("IntenInjMales", SqliteType.Real);
                    cmd.AddParameter("IntenInjFemales", SqliteType.Real);
                    cmd.AddParameter("DiabetesMales", SqliteType.Real);
                    cmd.AddParameter("DiabetesFemales", SqliteType.Real);
                    cmd.AddParameter("AIDSMales", SqliteType.Real);
                    cmd.AddParameter("AIDSFemales", SqliteType.Real);
                    cmd.AddParameter("ComDisNoAIDSMales", SqliteType.Real);
                    cmd.AddParameter("ComDisNoAIDSFemales", SqliteType.Real);
                    cmd.AddParameter("DiarrheaMales", SqliteType.Real);
                    cmd.AddParameter("DiarrheaFemales", SqliteType.Real);
                    cmd.AddParameter("MalariaMales", SqliteType.Real);
                    cmd.AddParameter("MalariaFemales", SqliteType.Real);
                    cmd.AddParameter("RespInfMales", SqliteType.Real);
                    cmd.AddParameter("RespInfFemales", SqliteType.Real);
                    cmd.AddParameter("MentalHealthMales", SqliteType.Real);
                    cmd.AddParameter("MentalHealthFemales", SqliteType.Real);
                    cmd.Prepare();
                    for (int r = 1; r <= NR; r++) {
                        for (int h = 0; h <= NCohorts; h++) {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = r;
                            cmd.Parameters[2].Value = h;
                            // The communicable totals use the same five slot pairs as in
                            // BulkInsertMorDet: 1, 21, 23, 25 and 27 for males, and the next even
                            // slots for females.
                            cmd.Parameters[3].Value = bulk[h, r, 1] + bulk[h, r, 21] + bulk[h, r, 23] + bulk[h, r, 25] + bulk[h, r, 27];
                            cmd.Parameters[4].Value = bulk[h, r, 2] + bulk[h, r, 22] + bulk[h, r, 24] + bulk[h, r, 26] + bulk[h, r, 28];
                            // The noncommunicable total adds malignant neoplasms (3),
                            // cardiovascular (5), digestive (7), respiratory (9), other group 2
                            // (11), diabetes (19) and mental health (29). With every one of these
                            // at 1, the stored male value is 7. Slot 30 and the other even slots
                            // give the female total.
                            cmd.Parameters[5].Value = bulk[h, r, 3] + bulk[h, r, 5] + bulk[h, r, 7] + bulk[h, r, 9] + bulk[h, r, 11] + bulk[h, r, 19] + bulk[h, r, 29];
                            cmd.Parameters[6].Value = bulk[h, r, 4] + bulk[h, r, 6] + bulk[h, r, 8] + bulk[h, r, 10] + bulk[h, r, 12] + bulk[h, r, 20] + bulk[h, r, 30];
                            // The injury total adds road traffic (13), other unintentional (15)
                            // and intentional injuries (17) for males, and slots 14, 16 and 18 for
                            // females.
                            cmd.Parameters[7].Value = bulk[h, r, 13] + bulk[h, r, 15] + bulk[h, r, 17];
                            cmd.Parameters[8].Value = bulk[h, r, 14] + bulk[h, r, 16] + bulk[h, r, 18];
                            cmd.Parameters[9].Value = bulk[h, r, 3];
                            cmd.Parameters[10].Value = bulk[h, r, 4];
                            cmd.Parameters[11].Value = bulk[h, r, 5];
                            cmd.Parameters[12].Value = bulk[h, r, 6];
                            cmd.Parameters[13].Value = bulk[h, r, 7];
                            cmd.Parameters[14].Value = bulk[h, r, 8];
                            cmd.Parameters[15].Value = bulk[h, r, 9];
                            cmd.Parameters[16].Value = bulk[h, r, 10];
                            cmd.Parameters[17].Value = bulk[h, r, 11];
                            cmd.Parameters[18].Value = bulk[h, r, 12];
                            cmd.Parameters[19].Value = bulk[h, r, 13];
                            cmd.Parameters[20].Value = bulk[h, r, 14];
                            cmd.Parameters[21].Value = bulk[h, r, 15];
                            cmd.Parameters[22].Value = bulk[h, r, 16];
                            cmd.Parameters[23].Value = bulk[h, r, 17];
                            cmd.Parameters[24].Value = bulk[h, r, 18];
                            cmd.Parameters[25].Value = bulk[h, r, 19];
                            cmd.Parameters[26].Value = bulk[h, r, 20];
                            cmd.Parameters[27].Value = bulk[h, r, 21];
                            cmd.Parameters[28].Value = bulk[h, r, 22];
                            cmd.Parameters[29].Value = bulk[h, r, 1];
                            cmd.Parameters[30].Value = bulk[h, r, 2];
                            cmd.Parameters[31].Value = bulk[h, r, 23];
                            cmd.Parameters[32].Value = bulk[h, r, 24];
                            cmd.Parameters[33].Value = bulk[h, r, 25];
                            cmd.Parameters[34].Value = bulk[h, r, 26];
                            cmd.Parameters[35].Value = bulk[h, r, 27];
                            cmd.Parameters[36].Value = bulk[h, r, 28];
                            cmd.Parameters[37].Value = bulk[h, r, 29];
                            cmd.Parameters[38].Value = bulk[h, r, 30];

                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                trx?.Commit();
            }
        }

        /// <summary>
        /// Writes stunting values for one time step into a table whose columns are Years, NCohorts
        /// and Region. The time step goes into Years, the cohort index into NCohorts and the region
        /// index into Region. The array layout is [cohort, region, gender], as in BulkInsertPop.
        /// </summary>
        public void BulkInsertStunt(double[,,] bulk, int NCohorts, int NR, int TimeId) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [StuntingByAge] (
                        [Years],
                        [NCohorts],
                        [Region],
                        [StuntingMales],
                        [StuntingFemales]
                    ) VALUES (
                        $Years,
                        $NCohorts,
                        $Region,
                        $StuntingMales,
                        $StuntingFemales
                    );";

                    cmd.AddParameter("Years", SqliteType.Integer);
                    cmd.AddParameter("NCohorts", SqliteType.Integer);
                    cmd.AddParameter("Region", SqliteType.Integer);
                    cmd.AddParameter("StuntingMales", SqliteType.Real);
                    cmd.AddParameter("StuntingFemales", SqliteType.Real);
                    cmd.Prepare();
                    for (int r = 1; r <= NR; r++) {
                        for (int h = 0; h <= NCohorts; h++) {
                            cmd.Parameters[0].Value = TimeId;
                            // Cohort goes to parameter 1 and region to parameter 2, the reverse of
                            // the loop nesting. Swapping them would still insert rows but would
                            // mislabel every value.
                            cmd.Parameters[1].Value = h;
                            cmd.Parameters[2].Value = r;
                            cmd.Parameters[3].Value = bulk[h, r, 1];
                            cmd.Parameters[4].Value = bulk[h, r, 2];
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                trx?.Commit();
            }

        }

        /// <summary>
        /// Writes time-independent normalising factors, one male and one female value per cohort
        /// and region. Because the table has no time column, a second call with the same regions
        /// and cohorts is rejected by the key.
        /// </summary>
        public void BulkInsertMorDetNormFactors(double[,,] bulk, int NCohorts, int NR) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [mor_det_norm_factors] (
                        [CohortId],
                        [RegionId],
                        [Males],
                        [Females]
                    ) VALUES (
                        $CohortId, 
                        $RegionId, 
                        $Males,
                        $Females
                    );";

                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("Males", SqliteType.Real);
                    cmd.AddParameter("Females", SqliteType.Real);
                    cmd.Prepare();
                    for (int r = 1; r <= NR; r++) {
                        for (int h = 0; h <= NCohorts; h++) {
                            cmd.Parameters[0].Value = h;
                            cmd.Parameters[1].Value = r;
                            cmd.Parameters[2].Value = bulk[h, r, 1];
                            cmd.Parameters[3].Value = bulk[h, r, 2];
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                trx?.Commit();
            }
        }

        /// <summary>
        /// Copies a [cohort, region, slot] factor array into mor_det_factors with no time column.
        /// Slots 1–20 go in order to the first twenty value columns. Slots 21 and 22 are skipped
        /// because the table has no AIDS columns. Slots 23–30 fill diarrhea, malaria, respiratory
        /// infection and mental health.
        /// </summary>
        public void BulkInsertMorDetFactors(double[,,] bulk, int NCohorts, int NR) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [mor_det_factors] (
                        [CohortId], 
                        [RegionId], 
                        [MortPerMalesComDis],
                        [MortPerFeMalesComDis],
                        [MaligNeoPlasMales],
                        [MaligNeoPlasFemales],
                        [CardioVascMales],
                        [CardioVascFemales],
                        [DigestiveMales],
                        [DigestiveFemales],
                        [RespiratoryMales],
                        [RespiratoryFemales],
                        [OtherG2Males],
                        [OtherG2Females],
                        [RoadTrafficAccMales],
                        [RoadTrafficAccFemales],
                        [OtherunintInjMales],
                        [OtherunintInjFemales],
                        [IntenInjMales],
                        [IntenInjFemales],
                        [DiabetesMales],
                        [DiabetesFemales],
                        [DiarrheaMales],
                        [DiarrheaFemales],
                        [MalariaMales],
                        [MalariaFemales],
                        [RespInfMales],
                        [RespInfFemales],
                        [MentalHealthMales],
                        [MentalHealthFemales]
                    ) VALUES (
                        $CohortId, 
                        $RegionId, 
                        $MortPerMalesComDis,
                        $MortPerFeMalesComDis,
                        $MaligNeoPlasMales,
                        $MaligNeoPlasFemales,
                        $CardioVascMales,
                        $CardioVascFemales,
                        $DigestiveMales,
                        $DigestiveFemales,
                        $RespiratoryMales,
                        $RespiratoryFemales,
                        $OtherG2Males,
                        $OtherG2Females,
                        $RoadTrafficAccMales,
                        $RoadTrafficAccFemales,
                        $OtherunintInjMales,
                        $OtherunintInjFemales,
                        $IntenInjMales,
                        $IntenInjFemales,
                        $DiabetesMales,
                        $DiabetesFemales,
                        $DiarrheaMales,
                        $DiarrheaFemales,
                        $MalariaMales,
                        $MalariaFemales,
                        $RespInfMales,
                        $RespInfFemales,
                        $MentalHealthMales,
                        $MentalHealthFemales
                    );";

                    cmd.AddParameter("CohortId", SqliteType.Integer);
                    cmd.AddParameter("RegionId", SqliteType.Integer);
                    cmd.AddParameter("MortPerMalesComDis", SqliteType.Real);
                    cmd.AddParameter("MortPerFeMalesComDis", SqliteType.Real);
                    cmd.AddParameter("MaligNeoPlasMales", SqliteType.Real);
                    cmd.AddParameter("MaligNeoPlasFemales", SqliteType.Real);
                    cmd.AddParameter("CardioVascMales", SqliteType.Real);
                    cmd.AddParameter("CardioVascFemales", SqliteType.Real);
                    cmd.AddParameter("DigestiveMales", SqliteType.Real);
                    cmd.AddParameter("DigestiveFemales", SqliteType.Real);
                    cmd.AddParameter("RespiratoryMales", SqliteType.Real);
                    cmd.AddParameter("RespiratoryFemales", SqliteType.Real);
                    cmd.AddParameter("OtherG2Males", SqliteType.Real);
                    cmd.AddParameter("OtherG2Females", SqliteType.Real);
                    cmd.AddParameter("RoadTrafficAccMales", SqliteType.Real);
                    cmd.AddParameter("RoadTrafficAccFemales", SqliteType.Real);
                    cmd.AddParameter("OtherunintInjMales", SqliteType.Real);
                    cmd.AddParameter("OtherunintInjFemales", SqliteType.Real);
                    cmd.AddParameter("IntenInjMales", SqliteType.Real);
                    cmd.AddParameter("IntenInjFemales", SqliteType.Real);
                    cmd.AddParameter("DiabetesMales", SqliteType.Real);
                    cmd.AddParameter("DiabetesFemales", SqliteType.Real);
                    cmd.AddParameter("DiarrheaMales", SqliteType.Real);
                    cmd.AddParameter("DiarrheaFemales", SqliteType.Real);
                    cmd.AddParameter("MalariaMales", SqliteType.Real);
                    cmd.AddParameter("MalariaFemales", SqliteType.Real);
                    cmd.AddParameter("RespInfMales", SqliteType.Real);
                    cmd.AddParameter("RespInfFemales", SqliteType.Real);
                    cmd.AddParameter("MentalHealthMales", SqliteType.Real);
                    cmd.AddParameter("MentalHealthFemales", SqliteType.Real);
                    cmd.Prepare();
                    for (int r = 1; r <= NR; r++) {
                        for (int h = 0; h <= NCohorts; h++) {
                            cmd.Parameters[0].Value = h;
                            cmd.Parameters[1].Value = r;
                            // Slots 1 and 2 are stored in the MortPerMalesComDis and
                            // MortPerFeMalesComDis columns. In the BulkInsertMorDet layout the
                            // same slots are written as ComDisNoAIDS.
                            cmd.Parameters[2].Value = bulk[h, r, 1];
                            cmd.Parameters[3].Value = bulk[h, r, 2];
                            cmd.Parameters[4].Value = bulk[h, r, 3];
                            cmd.Parameters[5].Value = bulk[h, r, 4];
                            cmd.Parameters[6].Value = bulk[h, r, 5];
                            cmd.Parameters[7].Value = bulk[h, r, 6];
                            cmd.Parameters[8].Value = bulk[h, r, 7];
                            cmd.Parameters[9].Value = bulk[h, r, 8];
                            cmd.Parameters[10].Value = bulk[h, r, 9];
                            cmd.Parameters[11].Value = bulk[h, r, 10];
                            cmd.Parameters[12].Value = bulk[h, r, 11];
                            cmd.Parameters[13].Value = bulk[h, r, 12];
                            cmd.Parameters[14].Value = bulk[h, r, 13];
                            cmd.Parameters[15].Value = bulk[h, r, 14];
                            cmd.Parameters[16].Value = bulk[h, r, 15];
                            cmd.Parameters[17].Value = bulk[h, r, 16];
                            cmd.Parameters[18].Value = bulk[h, r, 17];
                            cmd.Parameters[19].Value = bulk[h, r, 18];
                            cmd.Parameters[20].Value = bulk[h, r, 19];
                            cmd.Parameters[21].Value = bulk[h, r, 20];
                            // The jump from slot 20 to slot 23 keeps the parameters contiguous
                            // while leaving out slots 21 and 22.
                            cmd.Parameters[22].Value = bulk[h, r, 23];
                            cmd.Parameters[23].Value = bulk[h, r, 24];
                            cmd.Parameters[24].Value = bulk[h, r, 25];
                            cmd.Parameters[25].Value = bulk[h, r, 26];
                            cmd.Parameters[26].Value = bulk[h, r, 27];
                            cmd.Parameters[27].Value = bulk[h, r, 28];
                            cmd.Parameters[28].Value = bulk[h, r, 29];
                            cmd.Parameters[29].Value = bulk[h, r, 30];
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                trx?.Commit();
            }
        }

        /// <summary>
        /// Writes one value per region for a named variable and year. The array is indexed 1..NR,
        /// so slot 0 is never read. With NR = 3, it writes three rows whose Dim2 and Dim3 are both
        /// 0.
        /// </summary>
        public void BulkInsertHLProxDrivers(float[] bulk, int NR, int TimeId, string VarName) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [HLPROXIMATEDRIVERS] (
                        [VarName],
                        [Year],
                        [Region],
                        [Dim2],
                        [Dim3],
                        [DistalFormVal]
                    ) VALUES (
                        $VarName,
                        $Year,
                        $Region,
                        $Dim2,
                        $Dim3,
                        $DistalFormVal
                    );";

                    cmd.AddParameter("VarName", SqliteType.Integer);
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Region", SqliteType.Integer);
                    cmd.AddParameter("Dim2", SqliteType.Integer);
                    cmd.AddParameter("Dim3", SqliteType.Integer);
                    cmd.AddParameter("DistalFormVal", SqliteType.Real);
                    cmd.Prepare();
                    for (int r = 1; r <= NR; r++) {
                        cmd.Parameters[0].Value = VarName;
                        cmd.Parameters[1].Value = TimeId;
                        cmd.Parameters[2].Value = r;
                        // Zero in Dim2 and Dim3 marks a value with no extra dimension. Since both
                        // are part of the key, these rows cannot clash with the dimensioned rows
                        // written by the [region, Dim2] overload, which start at 1.
                        cmd.Parameters[3].Value = 0;
                        cmd.Parameters[4].Value = 0;
                        cmd.Parameters[5].Value = bulk[r];
                        cmd.ExecuteNonQuery();
                    }
                }
                trx?.Commit();
            }
        }

        /// <summary>
        /// Writes a [region, index] array for index 1..Dim2, so NR × Dim2 rows. For example, NR = 2
        /// and Dim2 = 3 give six rows. Column 0 of the second array index is not read.
        /// </summary>
        public void BulkInsertHLProxDrivers(float[,] bulk, int NR, int TimeId, string VarName, int Dim2) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [HLPROXIMATEDRIVERS] (
                        [VarName],
                        [Year],
                        [Region],
                        [Dim2],
                        [Dim3],
                        [DistalFormVal]
                    ) VALUES (
                        $VarName,
                        $Year,
                        $Region,
                        $Dim2,
                        $Dim3,
                        $DistalFormVal
                    );";

                    cmd.AddParameter("VarName", SqliteType.Integer);
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Region", SqliteType.Integer);
                    cmd.AddParameter("Dim2", SqliteType.Integer);
                    cmd.AddParameter("Dim3", SqliteType.Integer);
                    cmd.AddParameter("DistalFormVal", SqliteType.Real);
                    cmd.Prepare();
                    for (int r = 1; r <= NR; r++) {
                        for (int h = 1; h <= Dim2; h++) {
                            cmd.Parameters[0].Value = VarName;
                            cmd.Parameters[1].Value = TimeId;
                            cmd.Parameters[2].Value = r;
                            // The same index goes into both Dim2 and Dim3, so within these rows
                            // the key pair is (1,1), (2,2) and so on.
                            cmd.Parameters[3].Value = h;
                            cmd.Parameters[4].Value = h;
                            cmd.Parameters[5].Value = bulk[r, h];
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
                trx?.Commit();
            }
        }

        /// <summary>
        /// Collapses a two-gender [region, gender] array into one value per region, weighted by the
        /// matching populations in bulkP. The result is stored with Dim2 = 3 and Dim3 = 0, which
        /// keeps it apart from per-gender rows that use 1 or 2.
        /// </summary>
        public void BulkInsertHLProxDriversT(float[,] bulk, double[,] bulkP, int NR, int TimeId, string VarName) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [HLPROXIMATEDRIVERS] (
                        [VarName],
                        [Year],
                        [Region],
                        [Dim2],
                        [Dim3],
                        [DistalFormVal]
                    ) VALUES (
                        $VarName,
                        $Year,
                        $Region,
                        $Dim2,
                        $Dim3,
                        $DistalFormVal
                    );";

                    cmd.AddParameter("VarName", SqliteType.Integer);
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Region", SqliteType.Integer);
                    cmd.AddParameter("Dim2", SqliteType.Integer);
                    cmd.AddParameter("Dim3", SqliteType.Integer);
                    cmd.AddParameter("DistalFormVal", SqliteType.Real);

                    cmd.Prepare();
                    for (int r = 1; r <= NR; r++) {
                        cmd.Parameters[0].Value = VarName;
                        cmd.Parameters[1].Value = TimeId;
                        cmd.Parameters[2].Value = r;
                        cmd.Parameters[3].Value = 3;
                        cmd.Parameters[4].Value = 0;
                        // With values 10 and 20 and populations 100 and 300, the result is (10 ×
                        // 100 + 20 × 300) / 400 = 17.5. The arithmetic is done in double. If both
                        // populations are 0, the result is 0 / 0, which gives NaN.
                        cmd.Parameters[5].Value = (bulk[r, 1] * bulkP[r, 1] + bulk[r, 2] * bulkP[r, 2]) / (bulkP[r, 1] + bulkP[r, 2]);
                        cmd.ExecuteNonQuery();
                    }
                }
                trx?.Commit();
            }
        }

        /// <summary>
        /// Writes the same scalar value for every region 1..NR, with Dim2 and Dim3 set to 0, so a
        /// single number produces NR identical rows.
        /// </summary>
        public void BulkInsertHLProxDrivers(float bulk, int NR, int TimeId, string VarName) {
            using (var trx = Database.CurrentTransaction == null ? conn.BeginTransaction() : null) {
                using (var cmd = conn.CreateCommand()) {
                    // we are not validating total columns
                    cmd.CommandText = @"INSERT INTO [HLPROXIMATEDRIVERS] (
                        [VarName],
                        [Year],
                        [Region],
                        [Dim2],
                        [Dim3],
                        [DistalFormVal]
                    ) VALUES (
                        $VarName,
                        $Year,
                        $Region,
                        $Dim2,
                        $Dim3,
                        $DistalFormVal
                    );";

                    cmd.AddParameter("VarName", SqliteType.Integer);
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Region", SqliteType.Integer);
                    cmd.AddParameter("Dim2", SqliteType.Integer);
                    cmd.AddParameter("Dim3", SqliteType.Integer);
                    cmd.AddParameter("DistalFormVal", SqliteType.Real);
                    cmd.Prepare();
                    for (int r = 1; r <= NR; r++) {
                        cmd.Parameters[0].Value = VarName;
                        cmd.Parameters[1].Value = TimeId;
                        cmd.Parameters[2].Value = r;
                        cmd.Parameters[3].Value = 0;
                        cmd.Parameters[4].Value = 0;
                        cmd.Parameters[5].Value = bulk;
                        cmd.ExecuteNonQuery();
                    }
                }
                trx?.Commit();
            }
        }

        /// <summary>
        /// The factory behind IBasecase. It creates the context on the given working file, prepares
        /// the schema, then hands back the context with Enter already applied. Debug.Indent and
        /// Unindent only nest the debug-build messages that Truncate or Migrate write between them.
        /// </summary>
        public static IBasecase Open(bool truncate, IContext source, string sFileName) {
            System.Diagnostics.Debug.Indent();
            var result = new BasecaseContext(sFileName);

            // truncate = true throws away the whole existing database before rebuilding it. False
            // keeps the data and only applies any pending migrations.
            if (truncate) {
                Truncate(result, source);
            }
            else {
                Migrate(result);
            }

            System.Diagnostics.Debug.Unindent();
            // Enter returns this same instance, so the caller owns it and must dispose it.
            // Disposing is what commits the long transaction that Enter starts.
            return result.Enter();
        }

        /// <summary>
        /// Rebuilds the database from scratch. The file is deleted, migrations recreate every table
        /// along with the cohort and gender seeds, and then the time and region buckets are copied
        /// from the source's dimensions in one transaction.
        /// </summary>
        static void Truncate(BasecaseContext db, IContext source) {
            System.Diagnostics.Debug.WriteLine("constructing database");
            // Deleting first makes the following Migrate create a fresh schema, instead of
            // applying only the migrations that are missing from an existing file.
            db.Database.EnsureDeleted();
            db.Database.Migrate();
            // Turned off while seeding, so Add does not trigger change scans. Added entities are
            // still marked as Added and are saved by Flush. The setting is restored below, and
            // Enter turns it off again afterwards.
            db.ChangeTracker.AutoDetectChangesEnabled = false;
            System.Diagnostics.Debug.Indent();
            using (var trx = db.Database.BeginTransaction()) {
                // Each bucket's Key becomes the Seq and its Value becomes the Name, so the bucket
                // ids stored here are the ones the source uses for that axis.
                foreach (var bucket in source.GetDimension(Axis.Time).Buckets) {
                    db.TimeBuckets.Add(new TimeBucket { Seq = bucket.Key, Name = bucket.Value });
                }

                foreach (var bucket in source.GetDimension(Axis.Region).Buckets) {
                    db.RegionBuckets.Add(new RegionBucket { Seq = bucket.Key, Name = bucket.Value });
                }

                // Saves the staged buckets inside the transaction. If this throws, the transaction
                // is disposed without Commit, and the bucket rows are rolled back.
                db.Flush();
                trx.Commit();
            }
            System.Diagnostics.Debug.Unindent();
            db.ChangeTracker.AutoDetectChangesEnabled = true;
            System.Diagnostics.Debug.WriteLine("constructed database");
        }
        /// <summary>
        /// Used when the existing data is kept. It brings the schema up to date without deleting
        /// rows.
        /// </summary>
        static void Migrate(BasecaseContext db) {
            System.Diagnostics.Debug.WriteLine("migrating database");
            db.Database.Migrate();
            System.Diagnostics.Debug.WriteLine("migrated database");
        }
        /// <summary>
        /// Only stores the file name. The connection string is built later, when EF Core first
        /// calls OnConfiguring.
        /// </summary>
        public BasecaseContext(string WorkingFileName) {
            _sWorkingFileName = WorkingFileName;

        }
        public BasecaseContext() { }

        /// <summary>
        /// Options passed in here are already configured, so OnConfiguring skips building the
        /// connection string and ignores the working file name.
        /// </summary>
        public BasecaseContext(DbContextOptions<BasecaseContext> options)
        : base(options) { }

        /// <summary>
        /// Sets the context up for bulk work and must run before the bulk writers. It opens the
        /// connection if it is closed, applies the SQLite settings, switches off automatic change
        /// detection and automatic transactions, and starts the transaction that Exit later
        /// commits.
        /// </summary>
        private IBasecase Enter() {
            // This local shadows the conn property but holds the same EF-managed connection,
            // without the cast to SqliteConnection.
            var conn = Database.GetDbConnection();
            if (conn.State == System.Data.ConnectionState.Closed) {
                conn.Open();
            }
            using (var cmd = conn.CreateCommand()) {
                // speed focused on inserting data in chunks, having a backup is all but essential
                cmd.CommandText = "PRAGMA foreign_keys = OFF; PRAGMA ignore_check_constraints = ON; PRAGMA journal_mode = MEMORY; PRAGMA synchronous = OFF; ";
                cmd.ExecuteNonQuery();
            }
            ChangeTracker.AutoDetectChangesEnabled = false; // we will manage change tracking at a higher level
            Database.AutoTransactionsEnabled = false; // we will manage transactions at a higher level
            // The transaction is started through EF, so Database.CurrentTransaction is non-null
            // afterwards. The bulk writers test exactly that to decide not to open their own
            // transaction.
            Database.BeginTransaction(); // entry into main bulk of work
            return this;
        }
        /// <summary>
        /// Commits Enter's transaction if one is still open and turns change detection back on.
        /// Dispose calls it, so whatever has been written up to that point is made durable when the
        /// context is disposed.
        /// </summary>
        private void Exit() {
            if (Database.CurrentTransaction != null) {
                Database.CommitTransaction();
            }
            ChangeTracker.AutoDetectChangesEnabled = true;
        }
        /// <summary>
        /// Saves every entity staged with Add. Passing true accepts the changes once the save
        /// succeeds, so the same entities are not inserted again on the next Flush.
        /// </summary>
        public void Flush() {
            SaveChanges(true);
        }
        

        /// <summary>
        /// The bucket sets are exposed as plain sequences. Enumerating one runs a query against the
        /// database each time.
        /// </summary>
        IEnumerable<TimeBucket> IBasecase.TimeBuckets => TimeBuckets;

        IEnumerable<RegionBucket> IBasecase.RegionBuckets => RegionBuckets;

        IEnumerable<CohortBucket> IBasecase.CohortBuckets => CohortBuckets;

        IEnumerable<GenderBucket> IBasecase.GenderBuckets => GenderBuckets;

        /// <summary>
        /// The Add methods only stage an entity in the change tracker. Nothing reaches the database
        /// until Flush, and a staged key that duplicates an existing row fails only at that point.
        /// </summary>
        public void Add(PopBasecase record) {
            PopBasecase.Add(record);
        }

        public void Add(FerBasecase record) {
            FerBasecase.Add(record);
        }

        public void Add(MorBasecase record) {
            MorBasecase.Add(record);
        }

        public void Add(MorDetBaseCase record) {
            MorDetBaseCase.Add(record);
        }

        public void Add(MorbDetBaseCase record) {
            MorbDetBaseCase.Add(record);
        }

        public void Add(MorDetFactors record) {
            MorDetFactors.Add(record);
        }

        public void Add(MorDetNormFactors record) {
            MorDetNormFactors.Add(record);
        }

        public void Add(StuntingByAge record) {
            StuntingByAge.Add(record);
        }

        public void Add(EdnGradsBaseCase record) {
            EdnGradsBaseCase.Add(record);
        }

        public void Add(EdnYears25BaseCase record) {
            EdnYears25BaseCase.Add(record);
        }

        public void Add(EdnYears15BaseCase record) {
            EdnYears15BaseCase.Add(record);
        }

        public void Add(HLPROXIMATEDRIVERS record) {
            HLPROXIMATEDRIVERS.Add(record);
        }

        /// <summary>
        /// Deletes every row of the table mapped to modelType, using raw SQL on the connection. It
        /// bypasses the change tracker, so entities staged with Add for that table are untouched
        /// and are still inserted on the next Flush.
        /// </summary>
        public void Clear(Type modelType) {
            // The table name is taken from the EF model, so it follows the Table attribute on the
            // entity's partial class and does not need to be written here.
            string tableName = Model.FindEntityType(modelType).GetTableName();
            var conn = Database.GetDbConnection();
            if (conn.State == System.Data.ConnectionState.Closed) {
                conn.Open();
            }
            using (var cmd = conn.CreateCommand()) {
                // The brackets quote the table name for SQLite. The name comes from the model, not
                // from the caller.
                cmd.CommandText = "DELETE FROM ["
                    + tableName + "]";
                cmd.ExecuteNonQuery();
            }

        }

        /// <summary>
        /// Builds the SQLite connection string only when no options were passed in. The Basecase
        /// entry from the application config is read, its data source is made relative to the
        /// parent directory, and the working file name is substituted when one was given.
        /// </summary>
        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder) {
            try {
                if (!optionsBuilder.IsConfigured) {
                    var connectionString = AppConfig.ConnectionStrings["Basecase"].ConnectionString;
                    // For example, "Data Source=ifsPopWork.db" becomes "Data
                    // Source=../ifsPopWork.db". Every occurrence of "Source=" in the string is
                    // changed this way.
                    connectionString = connectionString.Replace("Source=", "Source=../");
                    if (_sWorkingFileName != null && _sWorkingFileName != "") {
                        // The replacement only takes effect when the configured string contains
                        // the exact default name ifsPopWork.db. With a working file named run2.db,
                        // the example above becomes "Data Source=../run2.db".
                        connectionString = connectionString.Replace("ifsPopWork.db", _sWorkingFileName);
                    }
                    optionsBuilder.UseSqlite(connectionString);
                }
            } catch (Exception ex) {
                // Logs the failure with this context named, then rethrows it unchanged, so EF Core
                // and the caller still see the original exception.
                _logger.Error(ex, "Error during OnConfiguring of BasecaseContext");
                throw;
            }
        }

        /// <summary>
        /// Declares the bucket entities, seeds the gender and cohort buckets, and sets a composite
        /// key on every result table. The keys are what make a repeated row fail on insert.
        /// </summary>
        protected override void OnModelCreating(ModelBuilder modelBuilder) {
            try {
                modelBuilder.Entity<TimeBucket>();
                modelBuilder.Entity<RegionBucket>();
                // HasData seeds become part of the migrations, so Migrate inserts these rows.
                // Gender Seq 1 and 2 match slots 1 and 2 of the gender dimension in the arrays
                // passed to the bulk writers.
                modelBuilder.Entity<GenderBucket>().HasData(
                        new GenderBucket { Seq = 1, Name = "Male" },
                        new GenderBucket { Seq = 2, Name = "Female" }
                    );
                // Twenty-two cohorts, Seq 0 to 21, cover the cohort indexes that the array writers
                // produce when NCohorts is 21.
                modelBuilder.Entity<CohortBucket>().HasData(
                     new CohortBucket { Seq = 0, Name = "infants" },
                     new CohortBucket { Seq = 1, Name = "1-4" },
                     new CohortBucket { Seq = 2, Name = "5-9" },
                     new CohortBucket { Seq = 3, Name = "10-14" },
                     new CohortBucket { Seq = 4, Name = "15-19" },
                     new CohortBucket { Seq = 5, Name = "20-24" },
                     new CohortBucket { Seq = 6, Name = "25-29" },
                     new CohortBucket { Seq = 7, Name = "30-34" },
                     new CohortBucket { Seq = 8, Name = "35-39" },
                     new CohortBucket { Seq = 9, Name = "40-44" },
                     new CohortBucket { Seq = 10, Name = "45-49" },
                     new CohortBucket { Seq = 11, Name = "50-54" },
                     new CohortBucket { Seq = 12, Name = "55-59" },
                     new CohortBucket { Seq = 13, Name = "60-64" },
                     new CohortBucket { Seq = 14, Name = "65-69" },
                     new CohortBucket { Seq = 15, Name = "70-74" },
                     new CohortBucket { Seq = 16, Name = "75-79" },
                     new CohortBucket { Seq = 17, Name = "80-84" },
                     new CohortBucket { Seq = 18, Name = "85-89" },
                     new CohortBucket { Seq = 19, Name = "90-94" },
                     new CohortBucket { Seq = 20, Name = "95-99" },
                     new CohortBucket { Seq = 21, Name = "100+" }
                    );
                // Result tables with a time dimension are keyed by time, region and cohort, so
                // each array writer can store a given time step only once unless those rows are
                // removed first.
                modelBuilder.Entity<PopBasecase>().HasKey(v => new { v.TimeId, v.RegionId, v.CohortId });
                modelBuilder.Entity<FerBasecase>().HasKey(v => new { v.TimeId, v.RegionId, v.CohortId });
                modelBuilder.Entity<MorBasecase>().HasKey(v => new { v.TimeId, v.RegionId, v.CohortId });
                modelBuilder.Entity<MorDetBaseCase>().HasKey(v => new { v.TimeId, v.RegionId, v.CohortId });
                modelBuilder.Entity<MorbDetBaseCase>().HasKey(v => new { v.TimeId, v.RegionId, v.CohortId });
                // The factor tables have no time column, so their key allows one row per region
                // and cohort in total.
                modelBuilder.Entity<MorDetFactors>().HasKey(v => new { v.RegionId, v.CohortId });
                modelBuilder.Entity<MorDetNormFactors>().HasKey(v => new { v.RegionId, v.CohortId });
                modelBuilder.Entity<StuntingByAge>().HasKey(v => new { v.Years, v.NCohorts, v.Region });
                modelBuilder.Entity<EdnGradsBaseCase>().HasKey(v => new { v.TimeId, v.RegionId, v.CohortId });
                modelBuilder.Entity<EdnYears25BaseCase>().HasKey(v => new { v.TimeId, v.RegionId, v.CohortId });
                modelBuilder.Entity<EdnYears15BaseCase>().HasKey(v => new { v.TimeId, v.RegionId, v.CohortId });
                // Every descriptive column is part of this key, so rows that differ only in Dim2
                // or Dim3 can coexist for the same variable, year and region.
                modelBuilder.Entity<HLPROXIMATEDRIVERS>().HasKey(v => new { v.VarName, v.Year, v.Region, v.Dim2, v.Dim3 });
                base.OnModelCreating(modelBuilder);
            } catch (Exception ex) {
                _logger.Error(ex, "Error during OnModelCreating of BasecaseContext");
                throw;
            }
        }

        /// <summary>
        /// Exit runs before the base Dispose, so the open transaction is committed while the
        /// connection is still alive.
        /// </summary>
        public override void Dispose() {
            Exit();
            base.Dispose();
        }
    }
}
