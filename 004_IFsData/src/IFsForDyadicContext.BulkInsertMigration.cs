/*
 * Writes square float matrices into SQLite tables that share the columns Year, Actor, Partner and
 * Val, one row per selected cell, and in one method updates such rows in place. Each method begins
 * a transaction on the connection field conn, prepares one parameterized statement, walks rows and
 * columns 1 through NR, rebinds the four parameters for each selected cell, executes, and commits
 * once at the end. The float[,] overloads keep only cells greater than zero, while the float?[,]
 * overloads keep every non-null cell, including zeros and negatives. Index 0 of each dimension is
 * never read. The MDYADMIGRANT pair stores the column index as Actor and the row index as Partner,
 * which is the reverse of every other method.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.Data.Sqlite;
using System.ComponentModel.Design;
using System.Data.Common;
using System.Diagnostics.Contracts;
using System.IO.Pipes;

namespace IFs.Data
{
    internal partial class IFsForDyadicContext : DbContext
    {
        /// <summary>
        /// Inserts each positive cell of bulk into XDYADMIGRANT, with Actor taken from the row
        /// index, Partner from the column index, and Year set to TimeId for every row. Example with
        /// NR = 2: if bulk[1,2] = 4.5 and all other cells are 0, the result is the single row
        /// (TimeId, 1, 2, 4.5).
        /// </summary>
        public void BulkInsertXDYADMIGRANT(float[,] bulk, int TimeId, int NR)
        {
            // The transaction begins before any insert, so all inserts form one unit. If an
            // ExecuteNonQuery throws, the using block disposes the transaction without Commit and
            // the rows inserted so far are rolled back. conn is expected to be open already.
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                // One command is created and reused for every cell. Combined with Prepare, this
                // reduces the per-cell work to rebinding four values and executing.
                using (SqliteCommand command = conn.CreateCommand())
                {

                    // The $-prefixed names are SQLite named parameters bound below, so no cell
                    // value is ever concatenated into the SQL text.
                    command.CommandText = @"INSERT INTO [XDYADMIGRANT] (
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

                    // The loop sets values by position, so the order of these four calls fixes the
                    // indexes: 0 is Year, 1 is Actor, 2 is Partner, 3 is Val. Reordering these
                    // calls without changing the loop would write values into the wrong columns.
                    command.AddParameter("Year", SqliteType.Integer);
                    command.AddParameter("Actor", SqliteType.Integer);
                    command.AddParameter("Partner", SqliteType.Integer);
                    command.AddParameter("Val", SqliteType.Real);

                    // Prepare runs after all four parameters are declared, so the compiled
                    // statement can be executed repeatedly with only the bound values changing.
                    command.Prepare();

                    // Both loops run from 1 to NR inclusive, so row 0 and column 0 are skipped.
                    // bulk needs an upper bound of at least NR in each dimension, or bulk[i, j]
                    // throws IndexOutOfRangeException. If NR is 0 or less, nothing is inserted and
                    // an empty transaction is committed.
                    for (int i = 1; i <= NR; i++)
                    {
                        for (int j = 1; j <= NR; j++)
                        {
                            // Zero, negative and NaN cells fail the > 0 test and produce no row. A
                            // matrix that is all zeros therefore writes nothing.
                            if (bulk[i, j] > 0)
                            {
                                command.Parameters[0].Value = TimeId;
                                // The loop counters themselves become the Actor and Partner keys,
                                // so cell [i, j] always maps to Actor i, Partner j.
                                command.Parameters[1].Value = i;
                                command.Parameters[2].Value = j;
                                // The float is boxed into the parameter and bound as a SQLite
                                // REAL.
                                command.Parameters[3].Value = bulk[i, j];
                                command.ExecuteNonQuery();

                            }
                        }
                    }

                    // Commit comes only after the full sweep, so no part of the matrix is
                    // committed midway.
                    transaction.Commit();
                }
            }


        }

        public void BulkInsertXDYADMIGRANT(float?[,] bulk, int TimeId, int NR)
        {
            // This nullable overload writes any cell that has a value, so 0 and negative numbers
            // are stored as rows, unlike the float[,] overload. Example: bulk[2,1] = 0 gives the
            // row (TimeId, 2, 1, 0), while bulk[1,2] = null gives no row.
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                using (SqliteCommand command = conn.CreateCommand())
                {

                    command.CommandText = @"INSERT INTO [XDYADMIGRANT] (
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

                    // The same 1..NR bounds apply, and index 0 is skipped in both dimensions.
                    for (int i = 1; i <= NR; i++)
                    {
                        for (int j = 1; j <= NR; j++)
                        {
                            // null is the only skip condition here, so a non-null cell holding NaN
                            // is still inserted.
                            if (bulk[i, j] != null)
                            {
                                command.Parameters[0].Value = TimeId;
                                command.Parameters[1].Value = i;
                                command.Parameters[2].Value = j;
                                // bulk[i, j] is non-null at this point, so boxing it yields a
                                // plain float and the bound value is never a database NULL.
                                command.Parameters[3].Value = bulk[i, j];
                                command.ExecuteNonQuery();

                            }
                        }
                    }

                    // A single commit covers every non-null cell. An exception before this line
                    // leaves the table unchanged.
                    transaction.Commit();
                }

            }
        }
        //MDyadMigrant

        public void BulkInsertMDYADMIGRANT(float[,] bulk, int TimeId, int NR)
        {
            // Inserts the positive cells into MDYADMIGRANT, but transposed: cell [i, j] is stored
            // with Actor = j and Partner = i. Example: bulk[1,2] = 3 becomes the row (TimeId, 2,
            // 1, 3), whereas the XDYADMIGRANT method would store (TimeId, 1, 2, 3).
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {

                using (SqliteCommand command = conn.CreateCommand())
                {
                    command.CommandText = @"INSERT INTO [MDYADMIGRANT] (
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

                    // i walks the rows and j the columns, as in the other methods; only the
                    // binding below is transposed.
                    for (int i = 1; i <= NR; i++)
                    {
                        for (int j = 1; j <= NR; j++)
                        {
                            // As with the other float[,] inserts, cells that are zero, negative or
                            // NaN are left out.
                            if (bulk[i, j] > 0)
                            {
                                command.Parameters[0].Value = TimeId;
                                // These two bindings are swapped relative to every other insert
                                // here. Changing either line flips the orientation of every stored
                                // pair.
                                command.Parameters[1].Value = j;
                                command.Parameters[2].Value = i;
                                command.Parameters[3].Value = bulk[i, j];
                                command.ExecuteNonQuery();

                            }
                        }
                    }

                    // The whole transposed matrix is committed in one step.
                    transaction.Commit();
                }
            }

        }
        public void BulkInsertMDYADMIGRANT(float?[,] bulk, int TimeId, int NR)
        {
            // This nullable version of the transposed MDYADMIGRANT insert uses the same mapping
            // (Actor = j, Partner = i). It stores every non-null cell, including zeros.
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {

                using (SqliteCommand command = conn.CreateCommand())
                {
                    command.CommandText = @"INSERT INTO [MDYADMIGRANT] (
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
                            // A zero cell passes this test and is stored, unlike in the float[,]
                            // overload above.
                            if (bulk[i, j] != null)
                            {
                                command.Parameters[0].Value = TimeId;
                                // The column index goes to Actor and the row index to Partner,
                                // matching the float[,] overload so that both overloads produce
                                // the same orientation.
                                command.Parameters[1].Value = j;
                                command.Parameters[2].Value = i;
                                command.Parameters[3].Value = bulk[i, j];
                                command.ExecuteNonQuery();

                            }
                        }
                    }

                    // One commit covers the whole matrix.
                    transaction.Commit();
                }

            }
        }

        //DyadMigrantForced
        public void BulkInsertDYADMIGRANTFORCED(float[,] bulk, int TimeId, int NR)
        {
            // Writes the positive cells into DYADMIGRANTFORCED, with Actor taken from the row
            // index and Partner from the column index. The flow is the same as the XDYADMIGRANT
            // float[,] insert.
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {

                using (SqliteCommand command = conn.CreateCommand())
                {
                    command.CommandText = @"INSERT INTO [DYADMIGRANTFORCED] (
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
                            // Only cells above zero become rows. A missing (Year, Actor, Partner)
                            // row in the table can therefore stand for a cell that was zero,
                            // negative or NaN.
                            if (bulk[i, j] > 0)
                            {
                                command.Parameters[0].Value = TimeId;
                                // Row index to Actor, column index to Partner, with no
                                // transposition.
                                command.Parameters[1].Value = i;
                                command.Parameters[2].Value = j;
                                command.Parameters[3].Value = bulk[i, j];
                                command.ExecuteNonQuery();

                            }
                        }
                    }

                    // All inserts for this TimeId become visible together when the transaction
                    // commits.
                    transaction.Commit();
                }
            }


        }

        public void BulkInsertDYADMIGRANTFORCED(float?[,] bulk, int TimeId, int NR)
        {
            // This nullable DYADMIGRANTFORCED insert stores every non-null cell, so a zero cell
            // becomes a row with Val 0.
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {

                using (SqliteCommand command = conn.CreateCommand())
                {
                    command.CommandText = @"INSERT INTO [DYADMIGRANTFORCED] (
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

                            // Non-null cells are written regardless of sign.
                            if (bulk[i, j] != null)
                            {
                                command.Parameters[0].Value = TimeId;
                                command.Parameters[1].Value = i;
                                command.Parameters[2].Value = j;
                                command.Parameters[3].Value = bulk[i, j];
                                command.ExecuteNonQuery();
                            }
                        }
                    }

                    // Commit after the sweep. If an insert fails, the using block disposes the
                    // transaction without committing, which undoes the earlier rows.
                    transaction.Commit();
                }

            }
        }
        //DyadMigrantForcedReturn
        public void BulkInsertDYADMIGRANTFORCEDRETURN(float[,] bulk, int TimeId, int NR)
        {
            // Writes the positive cells into DYADMIGRANTFORCEDRETURN, with Actor taken from the
            // row and Partner from the column, for Year = TimeId.
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {

                using (SqliteCommand command = conn.CreateCommand())
                {
                    command.CommandText = @"INSERT INTO [DYADMIGRANTFORCEDRETURN] (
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

                    // For NR regions this visits NR × NR cells. Example: NR = 3 checks nine cells
                    // and issues at most nine inserts.
                    for (int i = 1; i <= NR; i++)
                    {
                        for (int j = 1; j <= NR; j++)
                        {
                            if (bulk[i, j] > 0)
                            {
                                command.Parameters[0].Value = TimeId;
                                command.Parameters[1].Value = i;
                                command.Parameters[2].Value = j;
                                command.Parameters[3].Value = bulk[i, j];
                                // Each selected cell runs its own INSERT. Batching comes from the
                                // enclosing transaction, not from multi-row SQL.
                                command.ExecuteNonQuery();

                            }
                        }
                    }

                    transaction.Commit();
                }
            }


        }
        public void BulkInsertDYADMIGRANTFORCEDRETURN(float?[,] bulk, int TimeId, int NR)
        {
            // The nullable DYADMIGRANTFORCEDRETURN insert keeps zeros and negatives and drops only
            // null cells.
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {

                using (SqliteCommand command = conn.CreateCommand())
                {
                    command.CommandText = @"INSERT INTO [DYADMIGRANTFORCEDRETURN] (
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

                            // Cells left null are skipped, so they produce no row at all rather
                            // than a row with a NULL Val.
                            if (bulk[i, j] != null)
                            {
                                command.Parameters[0].Value = TimeId;
                                command.Parameters[1].Value = i;
                                command.Parameters[2].Value = j;
                                command.Parameters[3].Value = bulk[i, j];
                                command.ExecuteNonQuery();
                            }
                        }
                    }

                    // Single commit for the whole matrix.
                    transaction.Commit();
                }

            }
        }
        //DyadMigrant volume
        public void BulkInsertDYADMIGRANTVOL(float[,] bulk, int TimeId, int NR)
        {
            // Writes the positive cells into DYADMIGRANTVOL, with Actor taken from the row and
            // Partner from the column, using the same prepare-and-rebind loop as the other
            // float[,] inserts.
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {

                using (SqliteCommand command = conn.CreateCommand())
                {
                    command.CommandText = @"INSERT INTO [DYADMIGRANTVOL] (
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
                            // Zero, negative and NaN cells produce no row.
                            if (bulk[i, j] > 0)
                            {
                                command.Parameters[0].Value = TimeId;
                                command.Parameters[1].Value = i;
                                command.Parameters[2].Value = j;
                                command.Parameters[3].Value = bulk[i, j];
                                command.ExecuteNonQuery();

                            }
                        }
                    }

                    // The commit makes this TimeId's rows for DYADMIGRANTVOL permanent in one
                    // step.
                    transaction.Commit();
                }
            }

        }




        //DyadPopForeign
        public void BulkInsertDYADPOPFOREIGN(float[,] bulk, int TimeId, int NR)
        {
            // Writes the positive cells into DYADPOPFOREIGN. These rows are the ones
            // BulkUpdateDYADPOPFOREIGN later overwrites by matching Year, Actor and Partner.
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {

                using (SqliteCommand command = conn.CreateCommand())
                {
                    command.CommandText = @"INSERT INTO [DYADPOPFOREIGN] (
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
                            if (bulk[i, j] > 0)
                            {
                                command.Parameters[0].Value = TimeId;
                                // Actor = i and Partner = j here match the key order used by
                                // BulkUpdateDYADPOPFOREIGN, so an update aimed at cell [i, j]
                                // finds the row inserted from the same cell.
                                command.Parameters[1].Value = i;
                                command.Parameters[2].Value = j;
                                command.Parameters[3].Value = bulk[i, j];
                                command.ExecuteNonQuery();

                            }
                        }
                    }

                    // Commit after all cells have been inserted.
                    transaction.Commit();
                }
            }


        }

        public void BulkInsertDYADPOPFOREIGN(float?[,] bulk, int TimeId, int NR)
        {
            // This nullable DYADPOPFOREIGN insert stores every non-null cell, including zeros,
            // with the same Actor = row, Partner = column mapping.
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {

                using (SqliteCommand command = conn.CreateCommand())
                {
                    command.CommandText = @"INSERT INTO [DYADPOPFOREIGN] (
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

                            // A null cell is the only one left out.
                            if (bulk[i, j] != null)
                            {
                                command.Parameters[0].Value = TimeId;
                                command.Parameters[1].Value = i;
                                command.Parameters[2].Value = j;
                                command.Parameters[3].Value = bulk[i, j];
                                command.ExecuteNonQuery();
                            }
                        }
                    }

                    // The whole matrix is committed at once.
                    transaction.Commit();
                }

            }
        }

        /// <summary>
        /// Overwrites Val in existing DYADPOPFOREIGN rows for Year = TimeId. Cells are chosen by
        /// the bool mask bulk2 rather than by their values, so a masked cell holding zero or a
        /// negative value is still written. bulk and bulk2 must both be indexable up to [NR, NR]. A
        /// masked cell with no matching row changes nothing and raises no error, because the UPDATE
        /// simply affects zero rows. Example: bulk2[3,1] = true and bulk[3,1] = 0 sets Val to 0 on
        /// the row (TimeId, 3, 1).
        /// </summary>
        public void BulkUpdateDYADPOPFOREIGN(float[,] bulk, int TimeId, int NR, bool[,] bulk2)
        {
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {

                using (SqliteCommand command = conn.CreateCommand())
                {
                    // The WHERE clause matches on all three key columns. If several rows share the
                    // same Year, Actor and Partner, each of them receives the new Val.
                    command.CommandText = @"UPDATE [DYADPOPFOREIGN] SET
                        [Val] = $Val
                        WHERE 
                        [Year] = $Year
                        AND [Actor] = $Actor
                        AND [Partner] = $Partner;";

                    // The parameters are declared in the same order as in the inserts even though
                    // the SQL names Val first. Binding is by name, and the loop relies on index 3
                    // being Val.
                    command.AddParameter("Year", SqliteType.Integer);
                    command.AddParameter("Actor", SqliteType.Integer);
                    command.AddParameter("Partner", SqliteType.Integer);
                    command.AddParameter("Val", SqliteType.Real);

                    command.Prepare();
                    // Counts the UPDATE statements issued, one per true mask cell, not the rows
                    // actually changed.
                    int ccount = 0;
                    for (int i = 1; i <= NR; i++)
                    {
                        for (int j = 1; j <= NR; j++)
                        {

                            // The mask alone decides; the value in bulk is not checked for sign,
                            // zero or NaN before it is written.
                            if (bulk2[i, j])
                            {
                                command.Parameters[0].Value = TimeId;
                                command.Parameters[1].Value = i;
                                command.Parameters[2].Value = j;
                                // The value comes from bulk while the selection comes from bulk2.
                                // The two arrays must line up cell for cell.
                                command.Parameters[3].Value = bulk[i, j];
                                command.ExecuteNonQuery();
                                ccount++;
                            }
                        }
                    }

                    // All updates commit together. A failure partway leaves every row at its
                    // previous Val.
                    transaction.Commit();
                }

            }
        }

        //DyadPopForeignVol
        public void BulkInsertDYADPOPFOREIGNVOL(float[,] bulk, int TimeId, int NR)
        {
            // Writes the positive cells into DYADPOPFOREIGNVOL, with Actor taken from the row and
            // Partner from the column, all tagged with Year = TimeId.
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {


                using (SqliteCommand command = conn.CreateCommand())
                   {
                       command.CommandText = @"INSERT INTO [DYADPOPFOREIGNVOL] (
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
                               // As in the other float[,] inserts, only values above zero are
                               // stored.
                               if (bulk[i, j] > 0)
                               {
                                   command.Parameters[0].Value = TimeId;
                                   command.Parameters[1].Value = i;
                                   command.Parameters[2].Value = j;
                                   command.Parameters[3].Value = bulk[i, j];
                                   command.ExecuteNonQuery();

                               }
                           }
                       }

                       // One commit for the whole matrix.
                       transaction.Commit();
                   }

            }
        }


        //DyadPopForeignForced
        public void BulkInsertDYADPOPFOREIGNFORCED(float[,] bulk, int TimeId, int NR)
        {
            // Writes the positive cells into DYADPOPFOREIGNFORCED, with Actor taken from the row
            // and Partner from the column.
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {

                using (SqliteCommand command = conn.CreateCommand())
                {
                    command.CommandText = @"INSERT INTO [DYADPOPFOREIGNFORCED] (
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
                            // Cells that are zero, negative or NaN are dropped.
                            if (bulk[i, j] > 0)
                            {
                                command.Parameters[0].Value = TimeId;
                                command.Parameters[1].Value = i;
                                command.Parameters[2].Value = j;
                                command.Parameters[3].Value = bulk[i, j];
                                command.ExecuteNonQuery();

                            }
                        }
                    }

                    // The commit follows the full NR × NR sweep.
                    transaction.Commit();
                }
            }


        }
        public void BulkInsertDYADPOPFOREIGNFORCED(float?[,] bulk, int TimeId, int NR)
        {
            // This nullable DYADPOPFOREIGNFORCED insert stores every non-null cell whatever its
            // sign, using the same row/column mapping.
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {

                using (SqliteCommand command = conn.CreateCommand())
                {
                    command.CommandText = @"INSERT INTO [DYADPOPFOREIGNFORCED] (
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

                            // Only null cells are skipped.
                            if (bulk[i, j] != null)
                            {
                                command.Parameters[0].Value = TimeId;
                                command.Parameters[1].Value = i;
                                command.Parameters[2].Value = j;
                                command.Parameters[3].Value = bulk[i, j];
                                command.ExecuteNonQuery();
                            }
                        }
                    }

                    // Commit once for the whole matrix.
                    transaction.Commit();
                }

            }
        }

        //DyadMigForcedTargetPctPop
        public void BulkInsertDYADMIGFORCEDTARGETPCTPOP(float?[,] bulk, int TimeId, int NR)
        {
            // Inserts every non-null cell into DYADMIGFORCEDTARGETPCTPOP, with Actor taken from
            // the row and Partner from the column. A float[,] argument cannot bind to this
            // float?[,] parameter, because C# has no conversion between those array types.
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {

                using (SqliteCommand command = conn.CreateCommand())
                {
                    command.CommandText = @"INSERT INTO [DYADMIGFORCEDTARGETPCTPOP] (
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

                            // Zero cells are stored here as rows with Val 0, and only null cells
                            // are left out.
                            if (bulk[i, j] != null)
                            {
                                command.Parameters[0].Value = TimeId;
                                command.Parameters[1].Value = i;
                                command.Parameters[2].Value = j;
                                command.Parameters[3].Value = bulk[i, j];
                                command.ExecuteNonQuery();
                            }
                        }
                    }

                    // All rows for this TimeId are committed in one step. If an insert throws
                    // first, the transaction is disposed uncommitted.
                    transaction.Commit();
                }

            }
        }



    }






}
