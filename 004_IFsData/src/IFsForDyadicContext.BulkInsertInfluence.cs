/*
 * Writes actor-by-partner matrices for one time step into SQLite tables, one method per table and
 * element type, each row holding Year, Actor, Partner and Val. Every method opens a transaction on
 * the shared connection field conn, prepares one parameterized INSERT, and reuses it for each
 * selected cell, walking rows i and columns j from 1 to NR so index 0 of every dimension is never
 * read. Which cells become rows depends on the overload: nullable matrices skip only nulls,
 * non-nullable ones skip cells not above zero, and three-dimensional ones read only slice 1, two
 * of them storing e raised to the cell value. A call's rows commit together, and nothing is
 * deleted first, so calling twice with the same TimeId issues the same inserts again.
 */
using Microsoft.EntityFrameworkCore;
using System;
using Microsoft.Data.Sqlite;

namespace IFs.Data
{
    /// <summary>
    /// Database context for dyadic database
    /// </summary>
    internal partial class IFsForDyadicContext : DbContext
    {
        /// <summary>
        /// Inserts one row per non-null cell of bulk into DYADMILMSTOCK, with Actor i, Partner j
        /// and Year taken from TimeId. bulk must be at least (NR+1) by (NR+1), because the loops
        /// index 1..NR inclusive; a smaller array throws IndexOutOfRangeException partway through.
        /// For example, with NR = 3 up to nine rows can be written, including the diagonal cells
        /// (1,1), (2,2) and (3,3), since no cell with i equal to j is skipped. NR of 0 or less runs
        /// no loop and commits an empty transaction.
        /// </summary>
        public void BulkInsertDYADMILMSTOCK(float?[,] bulk, int TimeId, int NR)
        {
            // The transaction wraps every insert of this call, so the rows land in one commit. If
            // an exception escapes before Commit, disposing the uncommitted transaction rolls it
            // back and none of this call's rows remain.
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                // One command is created and reused for all cells; only its parameter values
                // change between executions.
                using (SqliteCommand cmd = conn.CreateCommand())
                {
                    // Parameters use the $name form that Microsoft.Data.Sqlite binds by name, and
                    // TimeId is stored in the Year column unchanged.
                    cmd.CommandText = @"INSERT INTO [DYADMILMSTOCK] (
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

                    // The loop below assigns parameters by position (0 to 3), not by name, so
                    // these calls must stay in the order Year, Actor, Partner, Val or values would
                    // go into the wrong columns.
                    cmd.AddParameter("Year", SqliteType.Integer);  //0
                    cmd.AddParameter("Actor", SqliteType.Integer); //1
                    cmd.AddParameter("Partner", SqliteType.Integer); //2
                    cmd.AddParameter("Val", SqliteType.Real);    //3

                    // Preparing once before the loop lets SQLite compile the INSERT a single time
                    // and rerun it for each cell.
                    cmd.Prepare();
                    // i is the actor index and j the partner index; both start at 1, so row and
                    // column 0 of bulk are ignored whatever they hold.
                    for (int i = 1; i <= NR; ++i)
                    {
                        for (int j = 1; j <= NR; ++j) {
                            // Only null cells are skipped: zero, negative and NaN values are still
                            // inserted. For example, bulk[2,3] = 0 with TimeId = 7 writes the row
                            // (7, 2, 3, 0).
                            if (bulk[i, j] != null)
                            {
                                // Year is reassigned on every pass even though TimeId does not
                                // change within the call.
                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // The non-null float? is boxed as a float, which the Real
                                // parameter stores as a floating-point value.
                                cmd.Parameters[3].Value = bulk[i, j];
                                // Each selected cell is its own INSERT; the row count of the call
                                // equals the number of cells that passed the test.
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }
                // Commit runs only after both loops finish and the command is disposed, so a
                // partial matrix is never committed by this method.
                transaction.Commit();
            }
        }
        /// <summary>
        /// Non-nullable overload for DYADDEPENDENCE; the nullable overload below writes to the same
        /// table. The same sizing rule applies: bulk needs at least NR+1 entries in each dimension.
        /// </summary>
        public void BulkInsertDYADDEPENDENCE(float[,] bulk, int TimeId, int NR)
        {
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                using (SqliteCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = @"INSERT INTO [DYADDEPENDENCE] (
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

                    cmd.AddParameter("Year", SqliteType.Integer);  //0
                    cmd.AddParameter("Actor", SqliteType.Integer); //1
                    cmd.AddParameter("Partner", SqliteType.Integer); //2
                    cmd.AddParameter("Val", SqliteType.Real);    //3

                    cmd.Prepare();
                    for (int i = 1; i <= NR; ++i)
                    {
                        for (int j = 1; j <= NR; ++j)
                        {
                            // Only strictly positive cells are stored: 0, negatives and NaN are
                            // skipped, since NaN fails every comparison. With bulk[1,2] = 0.25 and
                            // bulk[2,1] = 0, one row (TimeId, 1, 2, 0.25) is written and the
                            // reverse pair is left out.
                            if (bulk[i, j] > 0)
                            {
                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                cmd.Parameters[3].Value = bulk[i, j];
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }
                transaction.Commit();
            }
        }
        /// <summary>
        /// Nullable overload for DYADDEPENDENCE; unlike the float[,] version, it keeps zero and
        /// negative values and drops only nulls, so the same numbers can yield different row sets
        /// depending on which overload is called.
        /// </summary>
        public void BulkInsertDYADDEPENDENCE(float?[,] bulk, int TimeId, int NR)
        {
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                using (SqliteCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = @"INSERT INTO [DYADDEPENDENCE] (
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

                    cmd.AddParameter("Year", SqliteType.Integer);  //0
                    cmd.AddParameter("Actor", SqliteType.Integer); //1
                    cmd.AddParameter("Partner", SqliteType.Integer); //2
                    cmd.AddParameter("Val", SqliteType.Real);    //3

                    cmd.Prepare();
                    for (int i = 1; i <= NR; ++i)
                    {
                        for (int j = 1; j <= NR; ++j)
                        {
                            // A null cell produces no row at all; a stored Val is never NULL from
                            // this method.
                            if (bulk[i, j] != null)
                            {
                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                cmd.Parameters[3].Value = bulk[i, j];
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }
                transaction.Commit();
            }
        }
        /// <summary>
        /// Writes strictly positive cells of a two-dimensional matrix into DYADBANDWIDTH, using the
        /// same 1..NR walk and single transaction as the other overloads.
        /// </summary>
        public void BulkInsertDYADBANDWIDTH(float[,] bulk, int TimeId, int NR)
        {
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                using (SqliteCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = @"INSERT INTO [DYADBANDWIDTH] (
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

                    cmd.AddParameter("Year", SqliteType.Integer);  //0
                    cmd.AddParameter("Actor", SqliteType.Integer); //1
                    cmd.AddParameter("Partner", SqliteType.Integer); //2
                    cmd.AddParameter("Val", SqliteType.Real);    //3

                    cmd.Prepare();
                    for (int i = 1; i <= NR; ++i)
                    {
                        for (int j = 1; j <= NR; ++j)
                        {
                            // Cells at or below zero, and NaN cells, are left out, so a missing
                            // row here can mean the value was 0 or negative.
                            if (bulk[i, j] > 0)
                            {
                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                cmd.Parameters[3].Value = bulk[i, j];
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }
                transaction.Commit();
            }
        }
        /// <summary>
        /// Nullable overload for DYADBANDWIDTH; every non-null cell is written, including zeros and
        /// negatives.
        /// </summary>
        public void BulkInsertDYADBANDWIDTH(float?[,] bulk, int TimeId, int NR)
        {
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                using (SqliteCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = @"INSERT INTO [DYADBANDWIDTH] (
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

                    cmd.AddParameter("Year", SqliteType.Integer);  //0
                    cmd.AddParameter("Actor", SqliteType.Integer); //1
                    cmd.AddParameter("Partner", SqliteType.Integer); //2
                    cmd.AddParameter("Val", SqliteType.Real);    //3

                    cmd.Prepare();
                    for (int i = 1; i <= NR; ++i)
                    {
                        for (int j = 1; j <= NR; ++j)
                        {
                            if (bulk[i, j] != null)
                            {
                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                cmd.Parameters[3].Value = bulk[i, j];
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }
                transaction.Commit();
            }
        }
        /// <summary>
        /// Writes strictly positive cells of a two-dimensional matrix into DYADINFLUENCE under
        /// TimeId; the nullable overload that follows targets the same table with a different
        /// filter.
        /// </summary>
        public void BulkInsertDYADINFLUENCE(float[,] bulk, int TimeId, int NR)
        {
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                using (SqliteCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = @"INSERT INTO [DYADINFLUENCE] (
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

                    cmd.AddParameter("Year", SqliteType.Integer);  //0
                    cmd.AddParameter("Actor", SqliteType.Integer); //1
                    cmd.AddParameter("Partner", SqliteType.Integer); //2
                    cmd.AddParameter("Val", SqliteType.Real);    //3

                    cmd.Prepare();
                    for (int i = 1; i <= NR; ++i)
                    {
                        for (int j = 1; j <= NR; ++j)
                        {
                            // The filter is strictly greater than zero, so a cell of exactly 0
                            // produces no row.
                            if (bulk[i, j] > 0)
                            {
                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                cmd.Parameters[3].Value = bulk[i, j];
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }
                transaction.Commit();
            }
        }
        /// <summary>
        /// Nullable overload for DYADINFLUENCE; only nulls are skipped, so zero and negative cells
        /// become rows.
        /// </summary>
        public void BulkInsertDYADINFLUENCE(float?[,] bulk, int TimeId, int NR)
        {
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                using (SqliteCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = @"INSERT INTO [DYADINFLUENCE] (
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

                    cmd.AddParameter("Year", SqliteType.Integer);  //0
                    cmd.AddParameter("Actor", SqliteType.Integer); //1
                    cmd.AddParameter("Partner", SqliteType.Integer); //2
                    cmd.AddParameter("Val", SqliteType.Real);    //3

                    cmd.Prepare();
                    for (int i = 1; i <= NR; ++i)
                    {
                        for (int j = 1; j <= NR; ++j)
                        {
                            if (bulk[i, j] != null)
                            {
                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                cmd.Parameters[3].Value = bulk[i, j];
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }
                transaction.Commit();
            }
        }
        /// <summary>
        /// Reads a three-dimensional array but uses only slice 1 of the last dimension, so bulk
        /// needs at least NR+1 entries in its first two dimensions and at least 2 in the third.
        /// Slice 0 and any higher slices are never read.
        /// </summary>
        public void BulkInsertDYADINF_AID_PCTGDP(float[,,] bulk, int TimeId, int NR)
        {
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                using (SqliteCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = @"INSERT INTO [DYADINF_AID_PCTGDP] (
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

                    cmd.AddParameter("Year", SqliteType.Integer);  //0
                    cmd.AddParameter("Actor", SqliteType.Integer); //1
                    cmd.AddParameter("Partner", SqliteType.Integer); //2
                    cmd.AddParameter("Val", SqliteType.Real);    //3

                    cmd.Prepare();
                    for (int i = 1; i <= NR; ++i)
                    {
                        for (int j = 1; j <= NR; ++j)
                        {
                            // A cell is stored only when its slice-1 value is strictly above zero.
                            // For example, bulk[3,1,1] = 0.8 with TimeId = 7 writes (7, 3, 1,
                            // 0.8), while bulk[3,1,0] has no effect.
                            if (bulk[i,j,1] > 0)
                            {
                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // The value written is the same slice-1 element that passed the
                                // test, so the index in the test and in this line must change
                                // together.
                                cmd.Parameters[3].Value = bulk[i, j, 1];
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }
                transaction.Commit();
            }
        }
        /// <summary>
        /// Same slice-1 pattern as the method above, writing strictly positive cells into
        /// DYADINF_AID_PCTTOTALAID.
        /// </summary>
        public void BulkInsertDYADINF_AID_PCTTOTALAID(float[,,] bulk, int TimeId, int NR)
        {
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                using (SqliteCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = @"INSERT INTO [DYADINF_AID_PCTTOTALAID] (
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

                    cmd.AddParameter("Year", SqliteType.Integer);  //0
                    cmd.AddParameter("Actor", SqliteType.Integer); //1
                    cmd.AddParameter("Partner", SqliteType.Integer); //2
                    cmd.AddParameter("Val", SqliteType.Real);    //3

                    cmd.Prepare();
                    for (int i = 1; i <= NR; ++i)
                    {
                        for (int j = 1; j <= NR; ++j)
                        {
                            // Zero, negative and NaN cells in slice 1 are not written.
                            if (bulk[i, j, 1] > 0)
                            {
                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                cmd.Parameters[3].Value = bulk[i, j, 1];
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }
                transaction.Commit();
            }
        }
        /// <summary>
        /// Writes strictly positive slice-1 cells into DYADINF_ARMS_PCTGDSMIL, with the usual 1..NR
        /// actor and partner walk.
        /// </summary>
        public void BulkInsertDYADINF_ARMS_PCTGDSMIL(float[,,] bulk, int TimeId, int NR)
        {
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                using (SqliteCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = @"INSERT INTO [DYADINF_ARMS_PCTGDSMIL] (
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

                    cmd.AddParameter("Year", SqliteType.Integer);  //0
                    cmd.AddParameter("Actor", SqliteType.Integer); //1
                    cmd.AddParameter("Partner", SqliteType.Integer); //2
                    cmd.AddParameter("Val", SqliteType.Real);    //3

                    cmd.Prepare();
                    for (int i = 1; i <= NR; ++i)
                    {
                        for (int j = 1; j <= NR; ++j)
                        {
                            if (bulk[i, j, 1] > 0)
                            {
                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                cmd.Parameters[3].Value = bulk[i, j, 1];
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }
                transaction.Commit();
            }
        }
        /// <summary>
        /// Writes strictly positive slice-1 cells into DYADINF_ARMS_PCTMONADICARMS; sizing and
        /// rollback behave as in the other three-dimensional methods.
        /// </summary>
        public void BulkInsertDYADINF_ARMS_PCTMONADICARMS(float[,,] bulk, int TimeId, int NR)
        {
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                using (SqliteCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = @"INSERT INTO [DYADINF_ARMS_PCTMONADICARMS] (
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

                    cmd.AddParameter("Year", SqliteType.Integer);  //0
                    cmd.AddParameter("Actor", SqliteType.Integer); //1
                    cmd.AddParameter("Partner", SqliteType.Integer); //2
                    cmd.AddParameter("Val", SqliteType.Real);    //3

                    cmd.Prepare();
                    for (int i = 1; i <= NR; ++i)
                    {
                        for (int j = 1; j <= NR; ++j)
                        {
                            if (bulk[i, j, 1] > 0)
                            {
                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                cmd.Parameters[3].Value = bulk[i, j, 1];
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }
                transaction.Commit();
            }
        }
        /// <summary>
        /// Unlike the other slice-1 methods, this one stores e raised to the cell value instead of
        /// the cell value itself, so Val in DYADINF_ARMSBANDWIDTH is exp(bulk[i,j,1]).
        /// </summary>
        public void BulkInsertDYADINF_ARMSBANDWIDTH(float[,,] bulk, int TimeId, int NR)
        {
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                using (SqliteCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = @"INSERT INTO [DYADINF_ARMSBANDWIDTH] (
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

                    cmd.AddParameter("Year", SqliteType.Integer);  //0
                    cmd.AddParameter("Actor", SqliteType.Integer); //1
                    cmd.AddParameter("Partner", SqliteType.Integer); //2
                    cmd.AddParameter("Val", SqliteType.Real);    //3

                    cmd.Prepare();
                    for (int i = 1; i <= NR; ++i)
                    {
                        for (int j = 1; j <= NR; ++j)
                        {
                            // Math.Exp widens the float to double, and its result is above zero
                            // for every finite input, so this test excludes only negative infinity
                            // (giving 0) and NaN (giving NaN). A cell of 0 therefore still
                            // produces a row, with Val 1.
                            if (Math.Exp(bulk[i, j, 1]) > 0)
                            {
                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // The exponential is computed again rather than reused from the
                                // test; the stored value is a double, for example bulk[1,2,1] = 1
                                // stores about 2.718.
                                cmd.Parameters[3].Value = Math.Exp(bulk[i, j, 1]);
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }
                transaction.Commit();
            }
        }
        /// <summary>
        /// Writes strictly positive slice-1 cells into DYADINF_LOR_AVG, storing the raw value with
        /// no transformation.
        /// </summary>
        public void BulkInsertDYADINF_LOR_AVG(float[,,] bulk, int TimeId, int NR)
        {
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                using (SqliteCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = @"INSERT INTO [DYADINF_LOR_AVG] (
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

                    cmd.AddParameter("Year", SqliteType.Integer);  //0
                    cmd.AddParameter("Actor", SqliteType.Integer); //1
                    cmd.AddParameter("Partner", SqliteType.Integer); //2
                    cmd.AddParameter("Val", SqliteType.Real);    //3

                    cmd.Prepare();
                    for (int i = 1; i <= NR; ++i)
                    {
                        for (int j = 1; j <= NR; ++j)
                        {
                            // As in the other non-exponential slice-1 methods, a value of 0 or
                            // less, or NaN, yields no row.
                            if (bulk[i, j, 1] > 0)
                            {
                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                cmd.Parameters[3].Value = bulk[i, j, 1];
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }
                transaction.Commit();
            }
        }
        /// <summary>
        /// Writes strictly positive slice-1 cells into DYADINF_TOTALTRADE_PCTGDP under the given
        /// TimeId.
        /// </summary>
        public void BulkInsertDYADINF_TOTALTRADE_PCTGDP(float[,,] bulk, int TimeId, int NR)
        {
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                using (SqliteCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = @"INSERT INTO [DYADINF_TOTALTRADE_PCTGDP] (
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

                    cmd.AddParameter("Year", SqliteType.Integer);  //0
                    cmd.AddParameter("Actor", SqliteType.Integer); //1
                    cmd.AddParameter("Partner", SqliteType.Integer); //2
                    cmd.AddParameter("Val", SqliteType.Real);    //3

                    cmd.Prepare();
                    for (int i = 1; i <= NR; ++i)
                    {
                        for (int j = 1; j <= NR; ++j)
                        {
                            if (bulk[i, j, 1] > 0)
                            {
                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                cmd.Parameters[3].Value = bulk[i, j, 1];
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }
                transaction.Commit();
            }
        }
        /// <summary>
        /// Writes strictly positive slice-1 cells into DYADINF_TOTALTRADE_PCTMONADICTRADE; the
        /// whole matrix commits in one transaction or not at all.
        /// </summary>
        public void BulkInsertDYADINF_TOTALTRADE_PCTMONADICTRADE(float[,,] bulk, int TimeId, int NR)
        {
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                using (SqliteCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = @"INSERT INTO [DYADINF_TOTALTRADE_PCTMONADICTRADE] (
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

                    cmd.AddParameter("Year", SqliteType.Integer);  //0
                    cmd.AddParameter("Actor", SqliteType.Integer); //1
                    cmd.AddParameter("Partner", SqliteType.Integer); //2
                    cmd.AddParameter("Val", SqliteType.Real);    //3

                    cmd.Prepare();
                    for (int i = 1; i <= NR; ++i)
                    {
                        for (int j = 1; j <= NR; ++j)
                        {
                            if (bulk[i, j, 1] > 0)
                            {
                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                cmd.Parameters[3].Value = bulk[i, j, 1];
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }
                transaction.Commit();
            }
        }
        /// <summary>
        /// Like the arms bandwidth method, this stores exp(bulk[i,j,1]) into DYADINF_TRADEBANDWIDTH
        /// rather than the raw value.
        /// </summary>
        public void BulkInsertDYADINF_TRADEBANDWIDTH(float[,,] bulk, int TimeId, int NR)
        {
            using (SqliteTransaction transaction = conn.BeginTransaction())
            {
                using (SqliteCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = @"INSERT INTO [DYADINF_TRADEBANDWIDTH] (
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

                    cmd.AddParameter("Year", SqliteType.Integer);  //0
                    cmd.AddParameter("Actor", SqliteType.Integer); //1
                    cmd.AddParameter("Partner", SqliteType.Integer); //2
                    cmd.AddParameter("Val", SqliteType.Real);    //3

                    cmd.Prepare();
                    for (int i = 1; i <= NR; ++i)
                    {
                        for (int j = 1; j <= NR; ++j)
                        {
                            // Because exp of any finite value is positive, nearly every cell
                            // passes: bulk[2,2,1] = -3 still writes a row with Val about 0.0498,
                            // and only negative infinity or NaN is dropped.
                            if (Math.Exp(bulk[i, j, 1]) > 0)
                            {
                                cmd.Parameters[0].Value = TimeId;
                                cmd.Parameters[1].Value = i;
                                cmd.Parameters[2].Value = j;
                                // The stored Val is a double from Math.Exp, bound through the Real
                                // parameter like the float values elsewhere.
                                cmd.Parameters[3].Value = Math.Exp(bulk[i, j, 1]);
                                cmd.ExecuteNonQuery();
                            }
                        }
                    }
                }
                // Committing after the loops makes this table's rows for the call visible
                // together; an exception before this point leaves none of them.
                transaction.Commit();
            }
        }
    }
}
