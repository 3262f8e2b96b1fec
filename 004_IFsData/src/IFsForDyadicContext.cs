/*
 * An Entity Framework Core context over a SQLite database of country-pair tables, each keyed by
 * Actor, Partner and Year, plus two parameter tables. The connection string comes from
 * configuration and is redirected to the parent folder unless options were already supplied. Enter
 * puts the connection into a fast write mode and opens one transaction, which Exit commits. The
 * bulk insert methods skip the change tracker and write rows straight through prepared SQLite
 * commands. Clear empties a whole table by SQL. Errors during configuration and model building are
 * logged and rethrown, so the context fails instead of running half-configured.
 */
using Microsoft.Data.Sqlite;
using Microsoft.EntityFrameworkCore;
using NLog;
using System.Data;

namespace IFs.Data
{
    internal partial class IFsForDyadicContext : DbContext
    {

        /// <summary>
        /// Parameterless construction leaves optionsBuilder unconfigured, so OnConfiguring supplies
        /// the SQLite connection string from configuration.
        /// </summary>
        public IFsForDyadicContext()
            : base()
        { }

        /// <summary>
        /// Options passed here usually carry a provider already, so OnConfiguring sees IsConfigured
        /// as true and leaves them alone.
        /// </summary>
        public IFsForDyadicContext(DbContextOptions<IFsForDyadicContext> options)
            : base(options)
        { }

        /// <summary>
        /// Runs when the context first needs its options. Supplied options take priority over the
        /// configuration file.
        /// </summary>
        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            try
            {
                // Skipping this check would make the configuration-file database override a
                // provider that was set explicitly through options.
                if (!optionsBuilder.IsConfigured)
                {
                    // Looks up the entry named IFsForDyadic. A missing entry or a null connection
                    // string throws here, is logged below and rethrown.
                    string connectionStr = AppConfig.ConnectionStrings["IFsForDyadic"].ConnectionString;
                    // Every occurrence of "Source=" gains a "../" prefix. For example, "Data
                    // Source=ifs.db" becomes "Data Source=../ifs.db", so the file is found one
                    // folder above the working directory. An absolute path would also get the
                    // prefix.
                    connectionStr = connectionStr.Replace("Source=","Source=../");
                    optionsBuilder.UseSqlite(connectionStr);
                }
            }
            catch (Exception e)
            {
                // The rethrow keeps the original stack trace, so callers still see the failure
                // after it is logged.
                _logger.Error(e, $"Error during {nameof(this.OnConfiguring)} of {nameof(IFsForDyadicContext)}");
                throw;
            }
        }

        /// <summary>
        /// EF needs a key for every entity type that is not keyless, so every type listed here gets
        /// an explicit one. Any entity type left out and without its own key attribute would make
        /// model building fail. Most tables share the three-part key Actor, Partner, Year, so one
        /// row exists per ordered pair per year.
        /// </summary>
        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            try
            {
                // Actor and Partner are ordered. Actor 2 with Partner 5 and Actor 5 with Partner 2
                // in the same year are two separate keys.
                modelBuilder.Entity<XDYAD>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<XDYADAGR>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<XDYADENE>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<XDYADMAT>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<XDYADMAN>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<XDYADICT>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<XDYADSER>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<XDYADMIL>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<XDYADFDI>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<XDYADAID>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<XDYADMIGRANT>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<XDYADLOR>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADMIGRANTFORCED>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADMIGRANTFORCEDRETURN>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADPOPFOREIGNFORCED>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADMIGFORCEDTARGETPCTPOP>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADMIGVOLTARGETPCTPOP>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<MDYAD>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<MDYADAGR>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<MDYADENE>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<MDYADMAT>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<MDYADMAN>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<MDYADICT>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<MDYADSER>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<MDYADMIL>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<MDYADFDI>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<MDYADAID>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<MDYADMIGRANT>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<MDYADLOR>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<Distance>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADALLIANCE>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADIGO>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTREATY>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADBANDWIDTH>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADDEPENDENCE>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADINFLUENCE>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADPOPFOREIGN>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADMILMSTOCK>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTARIFFRATEAGR>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTARIFFRATEENE>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTARIFFRATEICT>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTARIFFRATEMAN>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTARIFFRATEMAT>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTARIFFRATESER>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTARIFFREVAGR>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTARIFFREVENE>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTARIFFREVICT>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTARIFFREVMAN>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTARIFFREVMAT>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTARIFFREVSER>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTRADECOMPLEMENTAGR>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTRADECOMPLEMENTENE>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTRADECOMPLEMENTICT>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTRADECOMPLEMENTMAN>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTRADECOMPLEMENTMAT>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTRADECOMPLEMENTSER>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADTRADEAGREEMENTINDEX>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADMIGRANTVOL>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADPOPFOREIGNVOL>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                // Default parameters are keyed by name alone, so each name can have at most one
                // default row.
                modelBuilder.Entity<ParametersDefault>()
                    .HasKey(r => new { r.ParameterName });
                // Detail rows add Sector to the pair and year, so one parameter can hold a
                // separate value for each sector of the same dyad and year.
                modelBuilder.Entity<ParametersDetail>()
                    .HasKey(r => new { r.ParameterName, r.Actor, r.Partner, r.Sector, r.Year });
                modelBuilder.Entity<DYADINF_AID_PCTGDP>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADINF_AID_PCTTOTALAID>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADINF_ARMS_PCTGDSMIL>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADINF_ARMS_PCTMONADICARMS>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADINF_ARMSBANDWIDTH>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADINF_LOR_AVG>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADINF_TOTALTRADE_PCTGDP>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADINF_TOTALTRADE_PCTMONADICTRADE>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                modelBuilder.Entity<DYADINF_TRADEBANDWIDTH>()
                    .HasKey(r => new { r.Actor, r.Partner, r.Year });
                
                // Called after the key setup, so anything the base class adds is applied on top of
                // the keys above.
                base.OnModelCreating(modelBuilder);
            }
            catch (Exception e)
            {
                _logger.Error(e, $"Error during {nameof(this.OnModelCreating)} of {nameof(IFsForDyadicContext)}");
                throw;
            }
        }

        /// <summary>
        /// Deletes every row of the table mapped to modelType in one SQL statement, outside the
        /// change tracker. Entities already tracked stay in memory with their old state. A type
        /// absent from the model makes FindEntityType return null, and the next call throws.
        /// </summary>
        public void Clear(Type modelType)
        {
            // Uses the mapped table name rather than the CLR type name, so a table renamed in the
            // mapping is still the one cleared.
            string tableName = Model.FindEntityType(modelType).GetTableName();

            var conn = Database.GetDbConnection();
            // Opens the connection only if it is closed and leaves it open afterwards. This also
            // prepares it for the bulk insert methods, which use the connection without opening
            // it.
            if (conn.State == ConnectionState.Closed) conn.Open();
            using (var cmd = conn.CreateCommand())
            {
                // The table name is bracket-quoted, so names that collide with SQL keywords still
                // parse.
                cmd.CommandText = "DELETE FROM [" + tableName + "]";
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Passing true marks all tracked entries unchanged after a successful save. While Enter is
        /// in effect, automatic change detection is off, so only state set through Add, Update,
        /// Remove or Attach reaches the database. Property edits on tracked entities are not picked
        /// up.
        /// </summary>
        public void Flush()
        {
            this.SaveChanges(true);
        }

        /// <summary>
        /// Call this before a long run of writes, and pair it with Exit to commit. Returns the same
        /// context so calls can be chained.
        /// </summary>
        public IFsForDyadicContext Enter()
        {
            var conn = Database.GetDbConnection();
            if (conn.State == ConnectionState.Closed) conn.Open();
            using (var cmd = conn.CreateCommand())
            {
                // Turns off foreign key enforcement and CHECK constraints, keeps the rollback
                // journal in memory and stops waiting for disk syncs. Writes get much faster, but
                // a crash mid-run can corrupt or lose the database file.
                cmd.CommandText =
                    "PRAGMA foreign_keys = OFF; " +
                    "PRAGMA ignore_check_constraints = ON; " +
                    "PRAGMA journal_mode = MEMORY; " +
                    "PRAGMA synchronous = OFF;";
                cmd.ExecuteNonQuery();
            }
            // Without this, every Add would scan all tracked entities, which grows with the number
            // of rows already loaded.
            this.ChangeTracker.AutoDetectChangesEnabled = false;
            // Stops SaveChanges from wrapping each call in its own transaction, so every save
            // joins the single transaction started on the next line.
            this.Database.AutoTransactionsEnabled = false;
            // Everything written through EF until Exit becomes one atomic unit, committed or lost
            // together.
            this.Database.BeginTransaction();
            return this;
        }

        public void Exit()
        {
            if (this.Database.CurrentTransaction != null)
                this.Database.CommitTransaction();
            this.ChangeTracker.AutoDetectChangesEnabled = true;
        }

        /* bulk inserts */

        private SqliteConnection conn => Database.GetDbConnection() as SqliteConnection;

        /// <summary>
        /// Writes an ActorCount by PartnerCount grid of values for one parameter, year and sector,
        /// all inside one SQLite transaction with a single prepared statement reused per row. Loops
        /// start at 1, so index 0 of bulk, RegIdx and RegIdx2 is never read. RegIdx needs more than
        /// ActorCount entries, RegIdx2 more than PartnerCount, and bulk must be at least that large
        /// in both dimensions.
        /// </summary>
        public void BulkInsertParametersDetail(float[,] bulk, int[] RegIdx, int[] RegIdx2, int ActorCount, int PartnerCount, int TimeId, string VarName, int Dim3Idx)
        {
            using (var transaction = conn.BeginTransaction())
            {
                using (var command = conn.CreateCommand())
                {
                    command.CommandText = @"INSERT INTO [ParametersDetail] (
                        [ParameterName],
                        [Year],
                        [Actor],
                        [Partner],
                        [Sector],
                        [ParameterValue]
                    ) VALUES (
                        $ParameterName,
                        $Year,
                        $Actor,
                        $Partner,
                        $Sector,
                        $ParameterValue
                    );";
                    command.AddParameter("ParameterName", SqliteType.Integer);
                    command.AddParameter("Year", SqliteType.Integer);
                    command.AddParameter("Actor", SqliteType.Integer);
                    command.AddParameter("Partner", SqliteType.Integer);
                    command.AddParameter("Sector", SqliteType.Integer);
                    command.AddParameter("ParameterValue", SqliteType.Real);
                    // Preparing once before the loops lets each row only rebind parameter values
                    // instead of reparsing the SQL.
                    command.Prepare();
                    // Loop indices are positions in bulk, and RegIdx and RegIdx2 turn them into
                    // the stored Actor and Partner codes. For example, ActorCount 2 and
                    // PartnerCount 3 give six rows: row (a=2, p=3) stores Actor RegIdx[2], Partner
                    // RegIdx2[3] and value bulk[2,3].
                    for (int a = 1; a <= ActorCount; a++)
                    {
                        for (int p = 1; p <= PartnerCount; p++)
                        {
                            // Parameters are set by position, so the indices must follow the order
                            // of the AddParameter calls above.
                            command.Parameters[0].Value = VarName;
                            command.Parameters[1].Value = TimeId;
                            command.Parameters[2].Value = RegIdx[a];
                            command.Parameters[3].Value = RegIdx2[p];
                            command.Parameters[4].Value = Dim3Idx;
                            // Every cell is inserted, including zeros and NaN, unlike the filtered
                            // XDYAD and MDYAD inserts below.
                            command.Parameters[5].Value = bulk[a, p];
                            command.ExecuteNonQuery();
                        }
                    }
                    // Without this commit, disposing the transaction rolls back every row written
                    // in this call.
                    transaction.Commit();
                }
            }
        }

        /// <summary>
        /// Inserts one detail row using the same statement as the bulk version, in its own
        /// transaction. It pays for preparing and committing on every call, so many rows are better
        /// written through BulkInsertParametersDetail.
        /// </summary>
        public void SingleInsertParametersDetail(float val, int RegIdx, int RegIdx2, int TimeId, string VarName, int Dim3Idx)
        {
            using (var transaction = conn.BeginTransaction())
            {
                using (var command = conn.CreateCommand())
                {
                    command.CommandText = @"INSERT INTO [ParametersDetail] (
                        [ParameterName],
                        [Year],
                        [Actor],
                        [Partner],
                        [Sector],
                        [ParameterValue]
                    ) VALUES (
                        $ParameterName,
                        $Year,
                        $Actor,
                        $Partner,
                        $Sector,
                        $ParameterValue
                    );";
                    command.AddParameter("ParameterName", SqliteType.Integer);
                    command.AddParameter("Year", SqliteType.Integer);
                    command.AddParameter("Actor", SqliteType.Integer);
                    command.AddParameter("Partner", SqliteType.Integer);
                    command.AddParameter("Sector", SqliteType.Integer);
                    command.AddParameter("ParameterValue", SqliteType.Real);
                    command.Prepare();
                    command.Parameters[0].Value = VarName;
                    command.Parameters[1].Value = TimeId;
                    command.Parameters[2].Value = RegIdx;
                    command.Parameters[3].Value = RegIdx2;
                    command.Parameters[4].Value = Dim3Idx;
                    command.Parameters[5].Value = val;
                    command.ExecuteNonQuery();
                    transaction.Commit();
                }
            }
        }

        /// <summary>
        /// Writes the NR by NR matrix stored in slice 0 of the third dimension of bulk as XDYAD
        /// rows for one year. Indices run from 1 to NR, so bulk needs at least NR+1 in the first
        /// two dimensions. Other slices of the third dimension are ignored.
        /// </summary>
        public void BulkInsertXDYAD(float[,,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            {
                using (var command = conn.CreateCommand())
                {
                    command.CommandText = @"INSERT INTO [XDYAD] (
                        [Year],
                        [Actor],
                        [Partner],
                        [Val]
                    ) VALUES (
                        $Year,
                        $Actor,
                        $Partner,
                        $Val
                    );";
                    command.AddParameter("Year", SqliteType.Integer);
                    command.AddParameter("Actor", SqliteType.Integer);
                    command.AddParameter("Partner", SqliteType.Integer);
                    command.AddParameter("Val", SqliteType.Real);
                    command.Prepare();
                    for (int i = 1; i <= NR; i++)
                    {
                        for (int j = 1; j <= NR; j++)
                        {
                            // Only strictly positive values are stored. Zero, negative and NaN
                            // cells produce no row, and readers must treat a missing pair as that
                            // absence. For example, bulk[2,3,0] = 5.5 stores Actor 2, Partner 3,
                            // Val 5.5, while bulk[3,2,0] = 0 stores nothing.
                            if (bulk[i, j, 0] > 0)
                            {
                                command.Parameters[0].Value = TimeId;
                                // The first array index becomes Actor and the second becomes
                                // Partner, unlike BulkInsertMDYAD.
                                command.Parameters[1].Value = i;
                                command.Parameters[2].Value = j;
                                command.Parameters[3].Value = bulk[i, j, 0];
                                command.ExecuteNonQuery();
                            }
                        }
                    }
                    transaction.Commit();
                }
            }
        }

        /// <summary>
        /// Same XDYAD write as the overload above, but for a two-dimensional nullable matrix. Here
        /// only null marks a missing value.
        /// </summary>
        public void BulkInsertXDYAD(float?[,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            {
                using (var command = conn.CreateCommand())
                {
                    command.CommandText = @"INSERT INTO [XDYAD] (
                        [Year],
                        [Actor],
                        [Partner],
                        [Val]
                    ) VALUES (
                        $Year,
                        $Actor,
                        $Partner,
                        $Val
                    );";
                    command.AddParameter("Year", SqliteType.Integer);
                    command.AddParameter("Actor", SqliteType.Integer);
                    command.AddParameter("Partner", SqliteType.Integer);
                    command.AddParameter("Val", SqliteType.Real);
                    command.Prepare();
                    for (int i = 1; i <= NR; i++)
                    {
                        for (int j = 1; j <= NR; j++)
                        {
                            // Zero and negative values are stored here, unlike the float[,,]
                            // overload. For example, bulk[1,4] = 0 gives a row with Val 0, and
                            // bulk[1,4] = null gives none.
                            if (bulk[i, j].HasValue)
                            {
                                command.Parameters[0].Value = TimeId;
                                command.Parameters[1].Value = i;
                                command.Parameters[2].Value = j;
                                command.Parameters[3].Value = bulk[i, j];
                                command.ExecuteNonQuery();
                            }
                        }
                    }
                    transaction.Commit();
                }
            }
        }

        /// <summary>
        /// Writes slice 0 of bulk into MDYAD for one year. Like the XDYAD overload, it keeps only
        /// strictly positive cells and reads indices 1 to NR.
        /// </summary>
        public void BulkInsertMDYAD(float[,,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            {
                using (var command = conn.CreateCommand())
                {
                    command.CommandText = @"INSERT INTO [MDYAD] (
                        [Year],
                        [Actor],
                        [Partner],
                        [Val]
                    ) VALUES (
                        $Year,
                        $Actor,
                        $Partner,
                        $Val
                    );";
                    command.AddParameter("Year", SqliteType.Integer);
                    command.AddParameter("Actor", SqliteType.Integer);
                    command.AddParameter("Partner", SqliteType.Integer);
                    command.AddParameter("Val", SqliteType.Real);
                    command.Prepare();
                    for (int i = 1; i <= NR; i++)
                    {
                        for (int j = 1; j <= NR; j++)
                        {
                            if (bulk[i, j, 0] > 0)
                            {
                                command.Parameters[0].Value = TimeId;
                                // The indices are swapped relative to BulkInsertXDYAD: the second
                                // index becomes Actor and the first becomes Partner. For example,
                                // bulk[2,3,0] = 4 is stored as Actor 3, Partner 2, Val 4.
                                command.Parameters[1].Value = j;
                                command.Parameters[2].Value = i;
                                command.Parameters[3].Value = bulk[i, j, 0];
                                command.ExecuteNonQuery();
                            }
                        }
                    }
                    // One commit covers the whole matrix, so a failure partway through leaves none
                    // of this call's rows in MDYAD.
                    transaction.Commit();
                }
            }
        }

    }
}
