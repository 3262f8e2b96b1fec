/*
 * Writes yearly actor-by-partner matrices of tariff rates, tariff revenues and trade complements
 * into SQLite tables that each have the columns Year, Actor, Partner and a real Val. Every method
 * follows the same path: it opens a transaction on the shared connection conn, builds one
 * parameterised INSERT, prepares it, walks actor i and partner j from 1 to NR, rebinds the four
 * parameters for each cell it keeps and executes, then commits. The float?[,] overloads keep any
 * non-null cell, including zero and negative values. The float[,,] overloads read one fixed third
 * index per table and keep only values above zero. Index 0 of the first two dimensions is never
 * read, and no method removes rows already stored for the year before inserting.
 */
namespace IFs.Data {
    using System.Data.Odbc;

    using Microsoft.EntityFrameworkCore;
    using Microsoft.EntityFrameworkCore.Infrastructure;
    using Microsoft.EntityFrameworkCore.Migrations;

    using Microsoft.Data.Sqlite;

    /// <summary>
    /// The class that contains the current context (collection of Entity Framework classes).
    /// </summary>
    internal partial class IFsForDyadicContext : DbContext {

        /// <summary>
        /// Inserts, within one transaction, every cell of <paramref name="bulk"/> that holds a value
        /// into the DYADTARIFFRATEMAT table for the year <paramref name="TimeId"/>, for actors and partners 1 to <paramref name="NR"/>.
        /// </summary>
        public void BulkInsertDYADTARIFFRATEMAT(float?[,] bulk, int TimeId, int NR) {

            // All inserts of one call share this transaction, so they become visible together at
            // Commit; if any ExecuteNonQuery throws, Commit is skipped and disposing the
            // uncommitted transaction rolls back every row of this call.
            using (var tran = conn.BeginTransaction()) {
                using (var cmd = conn.CreateCommand()) {
                    // Columns are named explicitly and the values come from $-prefixed parameters,
                    // so cell values are bound to the statement rather than spliced into the SQL
                    // text.
                    cmd.CommandText = @"INSERT INTO [DYADTARIFFRATEMAT] (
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
                    // The parameters are added in the order Year, Actor, Partner, Val, and the
                    // loop below sets them by position 0 to 3, so this order and those indexes
                    // must stay in step.
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Actor", SqliteType.Integer);
                    cmd.AddParameter("Partner", SqliteType.Integer);
                    cmd.AddParameter("Val", SqliteType.Real);
                    // Preparing once lets the same statement run for every cell, with only the
                    // parameter values changing between executions.
                    cmd.Prepare();

                    // Rows and columns run from 1 to NR inclusive, so index 0 is never read and
                    // each dimension needs at least NR+1 entries, or the indexer throws. For NR =
                    // 3 the nine cells (1,1) to (3,3) are checked; NR of 0 or less inserts nothing
                    // and commits an empty transaction.
                    for (int i = 1; i <= NR; i++) {

                        for (int j = 1; j <= NR; j++) {
                            // Only a null cell is skipped; 0 and negative values are stored,
                            // unlike the float[,,] overloads, which keep only values above zero.
                            if (bulk[i, j]!=null) {

                                // TimeId is constant for the whole call but is rebound on every
                                // row together with the two indexes.
                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // Example: with TimeId = 5 and bulk[2,3] = 0.1, this row is Year
                                // 5, Actor 2, Partner 3, Val 0.1; the nullable cell is known to
                                // hold a value here because of the null test above.
                                cmd.Parameters[3].Value = bulk[i, j];

                                // One INSERT runs per kept cell, so a call writes between 0 and
                                // NR*NR rows.
                                cmd.ExecuteNonQuery();
                            }

                        }
                    }
                    // Commit is the last step inside both using blocks; the command is disposed
                    // after it, then the transaction.
                    tran.Commit();
                }            
            }
        }


        /// <summary>
        /// Inserts, within one transaction, every positive value at sector index 3 of <paramref name="bulk"/>
        /// into the DYADTARIFFREVMAT table for the year <paramref name="TimeId"/>, for actors and partners 1 to <paramref name="NR"/>.
        /// </summary>
        public void BulkInsertDYADTARIFFREVMAT(float[,,] bulk, int TimeId, int NR) {

            // Same transaction pattern as the other writers: the rows for this year are stored
            // together, or on an exception none of them are.
            using (var tran = conn.BeginTransaction()) {
                using (var cmd = conn.CreateCommand()) {
                    // Nothing checks for rows already stored under TimeId, so calling this twice
                    // for the same year issues every INSERT again.
                    cmd.CommandText = @"INSERT INTO [DYADTARIFFREVMAT] (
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
                    // Year, Actor and Partner are bound as SQLite integers and Val as a real,
                    // matching the int indexes and float values set in the loop.
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Actor", SqliteType.Integer);
                    cmd.AddParameter("Partner", SqliteType.Integer);
                    cmd.AddParameter("Val", SqliteType.Real);
                    cmd.Prepare();

                    // The first two dimensions must reach index NR and the third must reach index
                    // 3, or reading a cell throws before anything is inserted for it.
                    for (int i = 1; i <= NR; i++) {

                        for (int j = 1; j <= NR; j++) {
                            // The test > 0f drops zeros, negatives and NaN, since NaN compares
                            // false. Example: values 0, -0.2 and 0.3 at (1,1), (1,2) and (1,3)
                            // give a single row, Actor 1, Partner 3, Val 0.3.
                            if (bulk[i, j, 3] > 0f) {

                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // Val reads the same third index as the test above; the two
                                // indexes must change together or the filter and the stored value
                                // would come from different slices.
                                cmd.Parameters[3].Value = bulk[i, j, 3];

                                cmd.ExecuteNonQuery();
                            }

                        }
                    }
                    // Reached only if every INSERT succeeded; an exception in the loop leaves this
                    // call with no stored rows.
                    tran.Commit();
                }
            }
        }


        /// <summary>
        /// Inserts, within one transaction, every positive value at sector index 4 of <paramref name="bulk"/>
        /// into the DYADTARIFFRATEMAN table for the year <paramref name="TimeId"/>, for actors and partners 1 to <paramref name="NR"/>.
        /// </summary>
        public void BulkInsertDYADTARIFFRATEMAN(float[,,] bulk, int TimeId, int NR) {

            // Writes to the same table as the float?[,] overload of this method below; the
            // argument type picks which filter applies, positive values here and non-null values
            // there.
            using (var tran = conn.BeginTransaction()) {
                using (var cmd = conn.CreateCommand()) {
                    // Both overloads of this method use identical SQL text, so a change to the
                    // table's columns has to be made in both.
                    cmd.CommandText = @"INSERT INTO [DYADTARIFFRATEMAN] (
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
                    // Parameter order must match the positional assignments at indexes 0 to 3
                    // below.
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Actor", SqliteType.Integer);
                    cmd.AddParameter("Partner", SqliteType.Integer);
                    cmd.AddParameter("Val", SqliteType.Real);
                    cmd.Prepare();

                    // For NR = 2 the loop visits (1,1), (1,2), (2,1) and (2,2), reading bulk[i, j,
                    // 4] in each.
                    for (int i = 1; i <= NR; i++) {

                        for (int j = 1; j <= NR; j++) {
                            // Slice 4 is read here, so the third dimension must have at least five
                            // entries; only values above zero become rows.
                            if (bulk[i, j, 4] > 0f) {

                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // The float read from slice 4 is stored as the row's Val for the
                                // pair (i, j).
                                cmd.Parameters[3].Value = bulk[i, j, 4];

                                // Each call of ExecuteNonQuery inserts one row for one
                                // actor-partner pair.
                                cmd.ExecuteNonQuery();
                            }

                        }
                    }
                    // Commits every row inserted by this call at once.
                    tran.Commit();
                }
            }
        }


        /// <summary>
        /// Inserts, within one transaction, every cell of <paramref name="bulk"/> that holds a value
        /// into the DYADTARIFFRATEMAN table for the year <paramref name="TimeId"/>, for actors and partners 1 to <paramref name="NR"/>.
        /// </summary>
        public void BulkInsertDYADTARIFFRATEMAN(float?[,] bulk, int TimeId, int NR) {

            // The float?[,] overload for the same table as the float[,,] version above; here
            // presence, not sign, decides whether a cell is written.
            using (var tran = conn.BeginTransaction()) {
                using (var cmd = conn.CreateCommand()) {
                    // Same INSERT text as the float[,,] overload, targeting the same table.
                    cmd.CommandText = @"INSERT INTO [DYADTARIFFRATEMAN] (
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
                    // Positions 0 to 3 used below correspond to these four additions in order.
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Actor", SqliteType.Integer);
                    cmd.AddParameter("Partner", SqliteType.Integer);
                    cmd.AddParameter("Val", SqliteType.Real);
                    cmd.Prepare();

                    // The array must be at least (NR+1) by (NR+1), since the loop reads index NR
                    // and skips index 0.
                    for (int i = 1; i <= NR; i++) {

                        for (int j = 1; j <= NR; j++) {
                            // A null cell means no row; a stored 0 is written as Val 0, so callers
                            // mark missing pairs with null rather than zero.
                            if (bulk[i, j] != null) {

                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // The nullable cell is passed as the parameter value only after
                                // the null test has shown it holds a number.
                                cmd.Parameters[3].Value = bulk[i, j];

                                cmd.ExecuteNonQuery();
                            }

                        }
                    }
                    // Commits all rows from this call together.
                    tran.Commit();
                }
            }
        }



        /// <summary>
        /// Inserts, within one transaction, every positive value at sector index 4 of <paramref name="bulk"/>
        /// into the DYADTARIFFREVMAN table for the year <paramref name="TimeId"/>, for actors and partners 1 to <paramref name="NR"/>.
        /// </summary>
        public void BulkInsertDYADTARIFFREVMAN(float[,,] bulk, int TimeId, int NR) {

            // The transaction groups every insert of this call so a failure part way through
            // leaves no partial year.
            using (var tran = conn.BeginTransaction()) {
                using (var cmd = conn.CreateCommand()) {
                    // Rows go to DYADTARIFFREVMAN, a different table from the rate tables above,
                    // though with the same four columns.
                    cmd.CommandText = @"INSERT INTO [DYADTARIFFREVMAN] (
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
                    // Same four parameters as every writer here; Val is the only real-typed one.
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Actor", SqliteType.Integer);
                    cmd.AddParameter("Partner", SqliteType.Integer);
                    cmd.AddParameter("Val", SqliteType.Real);
                    cmd.Prepare();

                    // i becomes the Actor value and j the Partner value of each row.
                    for (int i = 1; i <= NR; i++) {

                        for (int j = 1; j <= NR; j++) {
                            // Reads slice 4, the same third index that the float[,,] overload of
                            // BulkInsertDYADTARIFFRATEMAN reads, applied to whatever array the
                            // caller passes here.
                            if (bulk[i, j, 4] > 0f) {

                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // Only values that passed the > 0f test reach this assignment, so
                                // every stored Val from this method is positive.
                                cmd.Parameters[3].Value = bulk[i, j, 4];

                                cmd.ExecuteNonQuery();
                            }

                        }
                    }
                    // Ends the single transaction opened for this call.
                    tran.Commit();
                }
            }
        }



        /// <summary>
        /// Inserts, within one transaction, every positive value at sector index 5 of <paramref name="bulk"/>
        /// into the DYADTARIFFRATESER table for the year <paramref name="TimeId"/>, for actors and partners 1 to <paramref name="NR"/>.
        /// </summary>
        public void BulkInsertDYADTARIFFRATESER(float[,,] bulk, int TimeId, int NR) {

            // All of this call's rows share one transaction and are committed together at the end.
            using (var tran = conn.BeginTransaction()) {
                using (var cmd = conn.CreateCommand()) {
                    // Table DYADTARIFFRATESER also receives rows from the float?[,] overload that
                    // follows.
                    cmd.CommandText = @"INSERT INTO [DYADTARIFFRATESER] (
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
                    // Parameters are set by position below, so their order here is fixed.
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Actor", SqliteType.Integer);
                    cmd.AddParameter("Partner", SqliteType.Integer);
                    cmd.AddParameter("Val", SqliteType.Real);
                    cmd.Prepare();

                    // NR bounds both loops; for NR = 4 up to 16 rows can be written.
                    for (int i = 1; i <= NR; i++) {

                        for (int j = 1; j <= NR; j++) {
                            // The literal 0 is an int converted to float for the comparison, so
                            // this filter is the same as the > 0f used in the other float[,,]
                            // writers: zero, negative and NaN cells are skipped.
                            if (bulk[i, j, 5] > 0) {

                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // Val is taken from slice 5, the slice tested above.
                                cmd.Parameters[3].Value = bulk[i, j, 5];

                                // Executes the prepared statement with the values just bound.
                                cmd.ExecuteNonQuery();
                            }

                        }
                    }
                    // Commits after the last cell is processed.
                    tran.Commit();
                }
            }
        }

        /// <summary>
        /// Inserts, within one transaction, every cell of <paramref name="bulk"/> that holds a value
        /// into the DYADTARIFFRATESER table for the year <paramref name="TimeId"/>, for actors and partners 1 to <paramref name="NR"/>.
        /// </summary>
        public void BulkInsertDYADTARIFFRATESER(float?[,] bulk, int TimeId, int NR) {

            // One transaction covers every non-null cell written by this call.
            using (var tran = conn.BeginTransaction()) {
                using (var cmd = conn.CreateCommand()) {
                    // Same table and SQL text as the float[,,] overload of
                    // BulkInsertDYADTARIFFRATESER above.
                    cmd.CommandText = @"INSERT INTO [DYADTARIFFRATESER] (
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
                    // Order must stay Year, Actor, Partner, Val to match the positional sets
                    // below.
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Actor", SqliteType.Integer);
                    cmd.AddParameter("Partner", SqliteType.Integer);
                    cmd.AddParameter("Val", SqliteType.Real);
                    cmd.Prepare();

                    // Loops start at 1; entries in row 0 or column 0 of the array are never
                    // written.
                    for (int i = 1; i <= NR; i++) {

                        for (int j = 1; j <= NR; j++) {
                            // Non-null cells are kept whatever their sign; for example -0.5 at
                            // (3,1) becomes a row with Actor 3, Partner 1, Val -0.5.
                            if (bulk[i, j] != null) {

                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // The nullable value is known to be present here because of the
                                // null test above.
                                cmd.Parameters[3].Value = bulk[i, j];

                                cmd.ExecuteNonQuery();
                            }

                        }
                    }
                    // Commits all inserted rows together.
                    tran.Commit();
                }
            }
        }

        /// <summary>
        /// Inserts, within one transaction, every positive value at sector index 5 of <paramref name="bulk"/>
        /// into the DYADTARIFFREVSER table for the year <paramref name="TimeId"/>, for actors and partners 1 to <paramref name="NR"/>.
        /// </summary>
        public void BulkInsertDYADTARIFFREVSER(float[,,] bulk, int TimeId, int NR) {

            // Opens the transaction that wraps every insert for this year's matrix.
            using (var tran = conn.BeginTransaction()) {
                using (var cmd = conn.CreateCommand()) {
                    // Rows go to DYADTARIFFREVSER with the same four columns as the other tables.
                    cmd.CommandText = @"INSERT INTO [DYADTARIFFREVSER] (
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
                    // Four parameters bound by position 0 to 3 in the loop.
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Actor", SqliteType.Integer);
                    cmd.AddParameter("Partner", SqliteType.Integer);
                    cmd.AddParameter("Val", SqliteType.Real);
                    cmd.Prepare();

                    // Both loops run to NR inclusive, so the array's first two dimensions need
                    // length NR+1 or more.
                    for (int i = 1; i <= NR; i++) {

                        for (int j = 1; j <= NR; j++) {
                            // Slice 5 is tested, the same third index as the float[,,] overload of
                            // BulkInsertDYADTARIFFRATESER; only positive values pass.
                            if (bulk[i, j, 5] > 0f) {

                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // Stores the same slice-5 value that passed the test.
                                cmd.Parameters[3].Value = bulk[i, j, 5];

                                // One row per positive cell.
                                cmd.ExecuteNonQuery();
                            }

                        }
                    }
                    // Commits once after the loops finish.
                    tran.Commit();
                }
            }
        }


        /// <summary>
        /// Inserts, within one transaction, every positive value at sector index 6 of <paramref name="bulk"/>
        /// into the DYADTARIFFRATEICT table for the year <paramref name="TimeId"/>, for actors and partners 1 to <paramref name="NR"/>.
        /// </summary>
        public void BulkInsertDYADTARIFFRATEICT(float[,,] bulk, int TimeId, int NR) {

            // Every insert of this call runs inside this transaction and is stored together at
            // Commit.
            using (var tran = conn.BeginTransaction()) {
                using (var cmd = conn.CreateCommand()) {
                    // DYADTARIFFRATEICT is also the target of the float?[,] overload that follows.
                    cmd.CommandText = @"INSERT INTO [DYADTARIFFRATEICT] (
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
                    // Parameter order matches the indexes 0 to 3 used below.
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Actor", SqliteType.Integer);
                    cmd.AddParameter("Partner", SqliteType.Integer);
                    cmd.AddParameter("Val", SqliteType.Real);
                    cmd.Prepare();

                    // Rows and columns from 1 to NR; index 0 is skipped.
                    for (int i = 1; i <= NR; i++) {

                        for (int j = 1; j <= NR; j++) {
                            // Slice 6 is read, so the third dimension needs at least seven
                            // entries; the int 0 here converts to 0f, so zero, negative and NaN
                            // cells are skipped.
                            if (bulk[i, j, 6] > 0) {

                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // Val comes from the same slice 6 as the test.
                                cmd.Parameters[3].Value = bulk[i, j, 6];

                                // Writes one row for the current actor-partner pair.
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                    // Makes all this call's rows visible at once.
                    tran.Commit();
                }
            }
        }


        /// <summary>
        /// Inserts, within one transaction, every cell of <paramref name="bulk"/> that holds a value
        /// into the DYADTARIFFRATEICT table for the year <paramref name="TimeId"/>, for actors and partners 1 to <paramref name="NR"/>.
        /// </summary>
        public void BulkInsertDYADTARIFFRATEICT(float?[,] bulk, int TimeId, int NR) {

            // Transaction scope for the float?[,] overload of BulkInsertDYADTARIFFRATEICT.
            using (var tran = conn.BeginTransaction()) {
                using (var cmd = conn.CreateCommand()) {
                    // Same table and columns as the float[,,] overload of this method.
                    cmd.CommandText = @"INSERT INTO [DYADTARIFFRATEICT] (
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
                    // Bound by position below; keep this order.
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Actor", SqliteType.Integer);
                    cmd.AddParameter("Partner", SqliteType.Integer);
                    cmd.AddParameter("Val", SqliteType.Real);
                    cmd.Prepare();

                    // The array must be at least (NR+1) by (NR+1).
                    for (int i = 1; i <= NR; i++) {

                        for (int j = 1; j <= NR; j++) {
                            // Any present value is written, zero included; only null cells are
                            // left out.
                            if (bulk[i, j] != null) {

                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // The cell is known to hold a value here because of the null test
                                // above.
                                cmd.Parameters[3].Value = bulk[i, j];

                                cmd.ExecuteNonQuery();
                            }

                        }
                    }
                    // Commits every row from the loops.
                    tran.Commit();
                }
            }
        }

        /// <summary>
        /// Inserts, within one transaction, every positive value at sector index 6 of <paramref name="bulk"/>
        /// into the DYADTARIFFREVICT table for the year <paramref name="TimeId"/>, for actors and partners 1 to <paramref name="NR"/>.
        /// </summary>
        public void BulkInsertDYADTARIFFREVICT(float[,,] bulk, int TimeId, int NR) {

            // One transaction for the whole matrix; an exception before Commit leaves none of
            // these rows stored.
            using (var tran = conn.BeginTransaction()) {
                using (var cmd = conn.CreateCommand()) {
                    // Rows go to DYADTARIFFREVICT.
                    cmd.CommandText = @"INSERT INTO [DYADTARIFFREVICT] (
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
                    // Positional parameters in the order used below.
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Actor", SqliteType.Integer);
                    cmd.AddParameter("Partner", SqliteType.Integer);
                    cmd.AddParameter("Val", SqliteType.Real);
                    cmd.Prepare();

                    // i supplies Actor and j supplies Partner for each row.
                    for (int i = 1; i <= NR; i++) {

                        for (int j = 1; j <= NR; j++) {
                            // Tests slice 6, as the float[,,] overload of
                            // BulkInsertDYADTARIFFRATEICT does, keeping only values above zero.
                            if (bulk[i, j, 6] > 0f) {

                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // The stored Val is the slice-6 value that passed the test.
                                cmd.Parameters[3].Value = bulk[i, j, 6];

                                cmd.ExecuteNonQuery();
                            }

                        }
                    }
                    // Commits after all positive cells are inserted.
                    tran.Commit();
                }
            }
        }


        /// <summary>
        /// Inserts, within one transaction, every positive value at sector index 1 of <paramref name="bulk"/>
        /// into the DYADTRADECOMPLEMENTAGR table for the year <paramref name="TimeId"/>, for actors and partners 1 to <paramref name="NR"/>.
        /// </summary>
        public void BulkInsertDYADTRADECOMPLEMENTAGR(float[,,] bulk, int TimeId, int NR) {

            // All rows for this year go in under this single transaction.
            using (var tran = conn.BeginTransaction()) {
                using (var cmd = conn.CreateCommand()) {
                    // DYADTRADECOMPLEMENTAGR also receives rows from the float?[,] overload that
                    // follows.
                    cmd.CommandText = @"INSERT INTO [DYADTRADECOMPLEMENTAGR] (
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
                    // Order of additions fixes positions 0 to 3 used in the loop.
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Actor", SqliteType.Integer);
                    cmd.AddParameter("Partner", SqliteType.Integer);
                    cmd.AddParameter("Val", SqliteType.Real);
                    cmd.Prepare();

                    // For NR = 3, nine cells are checked, from (1,1) to (3,3).
                    for (int i = 1; i <= NR; i++) {

                        for (int j = 1; j <= NR; j++) {
                            // Slice 1 is read, the lowest third index any writer here uses; index
                            // 0 of that dimension is not read by any method shown.
                            if (bulk[i, j, 1] > 0f) {

                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // Val taken from slice 1, the slice tested above.
                                cmd.Parameters[3].Value = bulk[i, j, 1];

                                // One row per positive cell.
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                    // Commits the rows together.
                    tran.Commit();
                }
            }
        }


        /// <summary>
        /// Inserts, within one transaction, every cell of <paramref name="bulk"/> that holds a value
        /// into the DYADTRADECOMPLEMENTAGR table for the year <paramref name="TimeId"/>, for actors and partners 1 to <paramref name="NR"/>.
        /// </summary>
        public void BulkInsertDYADTRADECOMPLEMENTAGR(float?[,] bulk, int TimeId, int NR) {

            // Transaction for the float?[,] overload of BulkInsertDYADTARIFFRATEAGR's complement
            // table, DYADTRADECOMPLEMENTAGR.
            using (var tran = conn.BeginTransaction()) {
                using (var cmd = conn.CreateCommand()) {
                    // Same SQL as the float[,,] overload of BulkInsertDYADTRADECOMPLEMENTAGR.
                    cmd.CommandText = @"INSERT INTO [DYADTRADECOMPLEMENTAGR] (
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
                    // Positional parameters; order must match the sets below.
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Actor", SqliteType.Integer);
                    cmd.AddParameter("Partner", SqliteType.Integer);
                    cmd.AddParameter("Val", SqliteType.Real);
                    cmd.Prepare();

                    // Loops from 1 to NR inclusive.
                    for (int i = 1; i <= NR; i++) {

                        for (int j = 1; j <= NR; j++) {
                            // Presence, not sign, decides: non-null zeros and negatives are
                            // written.
                            if (bulk[i, j] != null) {

                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // The cell is known to hold a value here because of the null test
                                // above.
                                cmd.Parameters[3].Value = bulk[i, j];

                                cmd.ExecuteNonQuery();
                            }

                        }
                    }
                    // Commits all rows from this call.
                    tran.Commit();
                }
            }
        }


        /// <summary>
        /// Inserts, within one transaction, every positive value at sector index 2 of <paramref name="bulk"/>
        /// into the DYADTRADECOMPLEMENTENE table for the year <paramref name="TimeId"/>, for actors and partners 1 to <paramref name="NR"/>.
        /// </summary>
        public void BulkInsertDYADTRADECOMPLEMENTENE(float[,,] bulk, int TimeId, int NR) {

            // Wraps every insert of this call so they are stored together.
            using (var tran = conn.BeginTransaction()) {
                using (var cmd = conn.CreateCommand()) {
                    // Rows go to DYADTRADECOMPLEMENTENE, also written by the float?[,] overload
                    // that follows.
                    cmd.CommandText = @"INSERT INTO [DYADTRADECOMPLEMENTENE] (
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
                    // Parameters set by position 0 to 3 below.
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Actor", SqliteType.Integer);
                    cmd.AddParameter("Partner", SqliteType.Integer);
                    cmd.AddParameter("Val", SqliteType.Real);
                    cmd.Prepare();

                    // The first two array dimensions need at least NR+1 entries.
                    for (int i = 1; i <= NR; i++) {

                        for (int j = 1; j <= NR; j++) {
                            // Reads slice 2 and keeps only values above zero; the third dimension
                            // needs at least three entries.
                            if (bulk[i, j, 2] > 0f) {

                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // Val comes from slice 2, the slice tested above.
                                cmd.Parameters[3].Value = bulk[i, j, 2];

                                // Inserts the row for pair (i, j).
                                cmd.ExecuteNonQuery();
                            }

                        }
                    }
                    // Commits once after the loops.
                    tran.Commit();
                }
            }
        }

        /// <summary>
        /// Inserts, within one transaction, every cell of <paramref name="bulk"/> that holds a value
        /// into the DYADTRADECOMPLEMENTENE table for the year <paramref name="TimeId"/>, for actors and partners 1 to <paramref name="NR"/>.
        /// </summary>
        public void BulkInsertDYADTRADECOMPLEMENTENE(float?[,] bulk, int TimeId, int NR) {

            // One transaction for all non-null cells of this matrix.
            using (var tran = conn.BeginTransaction()) {
                using (var cmd = conn.CreateCommand()) {
                    // Same table and SQL as the float[,,] overload of
                    // BulkInsertDYADTRADECOMPLEMENTENE.
                    cmd.CommandText = @"INSERT INTO [DYADTRADECOMPLEMENTENE] (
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
                    // Order here must match the positional sets in the loop.
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Actor", SqliteType.Integer);
                    cmd.AddParameter("Partner", SqliteType.Integer);
                    cmd.AddParameter("Val", SqliteType.Real);
                    cmd.Prepare();

                    // Index 0 of the array is never read.
                    for (int i = 1; i <= NR; i++) {

                        for (int j = 1; j <= NR; j++) {
                            // Only null cells are skipped; every present value, including 0,
                            // becomes a row.
                            if (bulk[i, j] != null) {

                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // The null test above guarantees the cell holds a value here.
                                cmd.Parameters[3].Value = bulk[i, j];

                                cmd.ExecuteNonQuery();
                            }

                        }
                    }
                    // Commits the inserted rows together.
                    tran.Commit();
                }
            }
        }


        /// <summary>
        /// Inserts, within one transaction, every positive value at sector index 3 of <paramref name="bulk"/>
        /// into the DYADTRADECOMPLEMENTMAT table for the year <paramref name="TimeId"/>, for actors and partners 1 to <paramref name="NR"/>.
        /// </summary>
        public void BulkInsertDYADTRADECOMPLEMENTMAT(float[,,] bulk, int TimeId, int NR) {

            // Every insert of this call shares this transaction.
            using (var tran = conn.BeginTransaction()) {
                using (var cmd = conn.CreateCommand()) {
                    // Rows go to DYADTRADECOMPLEMENTMAT.
                    cmd.CommandText = @"INSERT INTO [DYADTRADECOMPLEMENTMAT] (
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
                    // Four positional parameters, set in the loop by index.
                    cmd.AddParameter("Year", SqliteType.Integer);
                    cmd.AddParameter("Actor", SqliteType.Integer);
                    cmd.AddParameter("Partner", SqliteType.Integer);
                    cmd.AddParameter("Val", SqliteType.Real);
                    cmd.Prepare();

                    // For NR = 2 up to four rows can be written.
                    for (int i = 1; i <= NR; i++) {

                        for (int j = 1; j <= NR; j++) {
                            // Slice 3 is tested, the same third index as
                            // BulkInsertDYADTARIFFREVMAT; only values above zero pass.
                            if (bulk[i, j, 3] > 0f) {

                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // Stores the slice-3 value that passed the test.
                                cmd.Parameters[3].Value = bulk[i, j, 3];

                                // One row per positive cell.
                                cmd.ExecuteNonQuery();
                            }

                        }
                    }
                    // Commits after the last cell, closing out this call's writes.
                    tran.Commit();
                }
            }
        }



    }
}
