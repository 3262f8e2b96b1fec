/*
 * Copies one time step of actor-by-partner matrices into SQLite tables, one row of Year, Actor,
 * Partner and Val per kept cell. Every method follows the same path: open a transaction on the
 * shared conn, create and prepare one parameterized INSERT, walk both indices from 1 to NR, rebind
 * the four parameters for each kept cell, execute, and commit once after the loops. Overloads
 * taking float?[,] keep every non-null cell. Overloads taking float[,,] read one fixed slice of
 * the third dimension and keep only values above zero. Tables prefixed M store the second index as
 * Actor; the others store the first index as Actor.
 */
using Microsoft.Data.Sqlite;
using Microsoft.EntityFrameworkCore;

namespace IFs.Data
{
    internal partial class IFsForDyadicContext : DbContext
    {
        #region "methods"
        /// <summary>
        /// Writes the non-null cells of bulk into MDYADMAN, each stamped with TimeId as Year. bulk
        /// must span at least NR+1 in both dimensions, because indices 1 to NR are read and index 0
        /// is never touched. A smaller array throws IndexOutOfRangeException mid-loop, and the
        /// uncommitted transaction is then discarded on dispose. An NR of zero or less inserts
        /// nothing and commits an empty transaction.
        /// </summary>
        public void BulkInsertMDYADMAN(float?[,] bulk, int TimeId, int NR)
        {
            // BeginTransaction comes before CreateCommand so the new command is bound to the open
            // transaction. Wrapping all inserts in one transaction avoids a separate commit for
            // each of up to NR*NR rows.
            using (var transaction = conn.BeginTransaction())
            using (var cmd = conn.CreateCommand())
            {
                // Named $ parameters keep the SQL text fixed, so it can be prepared once and
                // reused; only the bound values change per row.
                cmd.CommandText =
                    $"INSERT INTO [MDYADMAN] (" +
                    $"        [Year]," +
                    $"        [Actor]," +
                    $"        [Partner]," +
                    $"        [Val]" +
                    $"    ) VALUES (" +
                    $"        $Year," +
                    $"        $Actor," +
                    $"        $Partner," +
                    $"        $Val" +
                    $"    );";

                // Parameters are read back below by position 0 to 3, so this order of adds must
                // match the indexes used in the loop.
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);

                // Prepare compiles the statement once before the loop. Each ExecuteNonQuery then
                // reuses it with the current parameter values.
                cmd.Prepare();

                // Both loops start at 1 and include NR, so region numbering is one-based and row 0
                // and column 0 of bulk are ignored.
                for (int c = 1; (c <= NR); c++)
                {
                    for (int r = 1; (r <= NR); r++)
                    {
                        // Only null cells are skipped. Zero and negative values are still written,
                        // unlike in the float[,,] overloads.
                        if (bulk[c, r] != null)
                        {
                            // Year is rebound on every row even though TimeId never changes, so
                            // all rows from one call share the same Year.
                            cmd.Parameters[0].Value = TimeId;
                            // Actor comes from the inner index r and Partner from the outer index
                            // c, so the matrix is stored transposed relative to the X tables. For
                            // NR = 2 and bulk[1,2] = 0.5, the row is (TimeId, Actor 2, Partner 1,
                            // 0.5).
                            cmd.Parameters[1].Value = r;
                            cmd.Parameters[2].Value = c;
                            // Val is bound from a cell already checked non-null above, so this
                            // method never sends NULL to the Val column.
                            cmd.Parameters[3].Value = bulk[c, r];

                            // The affected-row count returned here is ignored. Any failing insert
                            // throws, which stops both loops before the commit.
                            cmd.ExecuteNonQuery();
                        }
                    }
                }

                // Commit runs only after every insert has succeeded. If any ExecuteNonQuery
                // throws, disposing the transaction without committing discards the rows inserted
                // so far, so a call is all or nothing.
                transaction.Commit();
            }
        }
        /// <summary>
        /// Inserts into XDYADSER from slice 5 of the third dimension of bulk, keeping only cells
        /// above zero. bulk needs at least NR+1 entries in the first two dimensions and at least 6
        /// in the third.
        /// </summary>
        public void BulkInsertXDYADSER(float[,,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText =
                    $"INSERT INTO [XDYADSER] (" +
                    $"        [Year]," +
                    $"        [Actor]," +
                    $"        [Partner]," +
                    $"        [Val]" +
                    $"    ) VALUES (" +
                    $"        $Year," +
                    $"        $Actor," +
                    $"        $Partner," +
                    $"        $Val" +
                    $"    );";

                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);

                cmd.Prepare();

                for (int c = 1; (c <= NR); c++)
                {
                    for (int r = 1; (r <= NR); r++)
                    {
                        // The > 0 test drops zeros, negatives and NaN, since any comparison with
                        // NaN is false, so absent and zero entries both leave no row. For example,
                        // slice-5 values 0, -1 and 2.5 yield one row with Val 2.5.
                        if (bulk[c, r, 5] > 0)
                        {
                            cmd.Parameters[0].Value = TimeId;
                            // Here the outer index c is Actor and r is Partner, the opposite of
                            // the MDYADSER overloads.
                            cmd.Parameters[1].Value = c;
                            cmd.Parameters[2].Value = r;
                            cmd.Parameters[3].Value = bulk[c, r, 5];

                            cmd.ExecuteNonQuery();
                        }
                    }
                }

                transaction.Commit();
            }
        }
        /// <summary>
        /// Uses the same target table as the float[,,] overload, but takes a two-dimensional matrix
        /// and keeps every non-null cell, including zeros and negatives. The orientation matches
        /// that overload, with c as Actor.
        /// </summary>
        public void BulkInsertXDYADSER(float?[,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText =
                    $"INSERT INTO [XDYADSER] (" +
                    $"        [Year]," +
                    $"        [Actor]," +
                    $"        [Partner]," +
                    $"        [Val]" +
                    $"    ) VALUES (" +
                    $"        $Year," +
                    $"        $Actor," +
                    $"        $Partner," +
                    $"        $Val" +
                    $"    );";

                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);

                cmd.Prepare();

                for (int c = 1; (c <= NR); c++)
                {
                    for (int r = 1; (r <= NR); r++)
                    {
                        // Assigning bulk[c, r] boxes the non-null float, so Val is bound as a
                        // plain number rather than a nullable wrapper.
                        if (bulk[c, r] != null) {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = c;
                            cmd.Parameters[2].Value = r;
                            cmd.Parameters[3].Value = bulk[c, r];

                            cmd.ExecuteNonQuery();
                        }
                    }
                }

                transaction.Commit();
            }
        }
        /// <summary>
        /// Reads the same slice 5 as BulkInsertXDYADSER but writes it transposed, with r as Actor
        /// and c as Partner. With NR = 3, the cell bulk[1,3,5] becomes the row Actor 3, Partner 1.
        /// </summary>
        public void BulkInsertMDYADSER(float[,,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText =
                    $"INSERT INTO [MDYADSER] (" +
                    $"        [Year]," +
                    $"        [Actor]," +
                    $"        [Partner]," +
                    $"        [Val]" +
                    $"    ) VALUES (" +
                    $"        $Year," +
                    $"        $Actor," +
                    $"        $Partner," +
                    $"        $Val" +
                    $"    );";

                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);

                cmd.Prepare();

                for (int c = 1; (c <= NR); c++)
                {
                    for (int r = 1; (r <= NR); r++)
                    {
                        // Cells that are zero, negative or NaN are dropped, so this call adds only
                        // strictly positive values for the year.
                        if (bulk[c, r,5] > 0)
                        {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = r;
                            cmd.Parameters[2].Value = c;
                            cmd.Parameters[3].Value = bulk[c, r,5];

                            cmd.ExecuteNonQuery();
                        }
                    }
                }

                transaction.Commit();
            }
        }
        /// <summary>
        /// Null-filtered counterpart of the float[,,] MDYADSER overload. It keeps the same
        /// transposed orientation, writing r as Actor and c as Partner, and writes zero or negative
        /// values as they are.
        /// </summary>
        public void BulkInsertMDYADSER(float?[,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText =
                    $"INSERT INTO [MDYADSER] (" +
                    $"        [Year]," +
                    $"        [Actor]," +
                    $"        [Partner]," +
                    $"        [Val]" +
                    $"    ) VALUES (" +
                    $"        $Year," +
                    $"        $Actor," +
                    $"        $Partner," +
                    $"        $Val" +
                    $"    );";

                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);

                cmd.Prepare();

                for (int c = 1; (c <= NR); c++)
                {
                    for (int r = 1; (r <= NR); r++)
                    {
                        if (bulk[c, r] != null)
                        {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = r;
                            cmd.Parameters[2].Value = c;
                            cmd.Parameters[3].Value = bulk[c, r];

                            cmd.ExecuteNonQuery();
                        }
                    }
                }

                transaction.Commit();
            }
        }
        /// <summary>
        /// Inserts slice 6 of the third dimension into XDYADICT, so bulk needs at least 7 entries
        /// in that dimension. Orientation is c as Actor and r as Partner.
        /// </summary>
        public void BulkInsertXDYADICT(float[,,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText =
                    $"INSERT INTO [XDYADICT] (" +
                    $"        [Year]," +
                    $"        [Actor]," +
                    $"        [Partner]," +
                    $"        [Val]" +
                    $"    ) VALUES (" +
                    $"        $Year," +
                    $"        $Actor," +
                    $"        $Partner," +
                    $"        $Val" +
                    $"    );";

                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);

                cmd.Prepare();

                for (int c = 1; (c <= NR); c++)
                {
                    for (int r = 1; (r <= NR); r++)
                    {
                        // Uses the same positive-only filter as the other float[,,] overloads. A
                        // slice left entirely at the default zero produces a committed transaction
                        // with no rows.
                        if (bulk[c, r, 6] > 0)
                        {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = c;
                            cmd.Parameters[2].Value = r;
                            cmd.Parameters[3].Value = bulk[c, r, 6];

                            cmd.ExecuteNonQuery();
                        }
                    }
                }

                transaction.Commit();
            }
        }
        /// <summary>
        /// Keeps every non-null cell of a two-dimensional matrix in XDYADICT, with c as Actor and r
        /// as Partner, matching the float[,,] overload of the same name.
        /// </summary>
        public void BulkInsertXDYADICT(float?[,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText =
                    $"INSERT INTO [XDYADICT] (" +
                    $"        [Year]," +
                    $"        [Actor]," +
                    $"        [Partner]," +
                    $"        [Val]" +
                    $"    ) VALUES (" +
                    $"        $Year," +
                    $"        $Actor," +
                    $"        $Partner," +
                    $"        $Val" +
                    $"    );";

                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);

                cmd.Prepare();

                for (int c = 1; (c <= NR); c++)
                {
                    for (int r = 1; (r <= NR); r++)
                    {
                        if (bulk[c, r] != null)
                        {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = c;
                            cmd.Parameters[2].Value = r;
                            cmd.Parameters[3].Value = bulk[c, r];

                            cmd.ExecuteNonQuery();
                        }
                    }
                }

                transaction.Commit();
            }
        }
        /// <summary>
        /// Reads slice 6 and writes it transposed into MDYADICT, with r as Actor and c as Partner.
        /// This mirrors XDYADICT, which stores slice 6 with c as Actor.
        /// </summary>
        public void BulkInsertMDYADICT(float[,,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText =
                    $"INSERT INTO [MDYADICT] (" +
                    $"        [Year]," +
                    $"        [Actor]," +
                    $"        [Partner]," +
                    $"        [Val]" +
                    $"    ) VALUES (" +
                    $"        $Year," +
                    $"        $Actor," +
                    $"        $Partner," +
                    $"        $Val" +
                    $"    );";

                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);

                cmd.Prepare();

                for (int c = 1; (c <= NR); c++)
                {
                    for (int r = 1; (r <= NR); r++)
                    {
                        if (bulk[c, r, 6] > 0)
                        {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = r;
                            cmd.Parameters[2].Value = c;
                            cmd.Parameters[3].Value = bulk[c, r, 6];

                            cmd.ExecuteNonQuery();
                        }
                    }
                }

                transaction.Commit();
            }
        }
        /// <summary>
        /// Null-filtered, transposed counterpart for MDYADICT. Non-null zero or negative cells are
        /// inserted.
        /// </summary>
        public void BulkInsertMDYADICT(float?[,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText =
                    $"INSERT INTO [MDYADICT] (" +
                    $"        [Year]," +
                    $"        [Actor]," +
                    $"        [Partner]," +
                    $"        [Val]" +
                    $"    ) VALUES (" +
                    $"        $Year," +
                    $"        $Actor," +
                    $"        $Partner," +
                    $"        $Val" +
                    $"    );";

                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);

                cmd.Prepare();

                for (int c = 1; (c <= NR); c++)
                {
                    for (int r = 1; (r <= NR); r++)
                    {
                        if (bulk[c, r] != null)
                        {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = r;
                            cmd.Parameters[2].Value = c;
                            cmd.Parameters[3].Value = bulk[c, r];

                            cmd.ExecuteNonQuery();
                        }
                    }
                }

                transaction.Commit();
            }
        }
        /// <summary>
        /// Writes slice 1 of the third dimension to DYADTARIFFRATEAGR, with c as Actor and r as
        /// Partner. The third dimension of bulk needs at least 2 entries, and slice 0 is never
        /// read.
        /// </summary>
        public void BulkInsertDYADTARIFFRATEAGR(float[,,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText =
                    $"INSERT INTO [DYADTARIFFRATEAGR] (" +
                    $"        [Year]," +
                    $"        [Actor]," +
                    $"        [Partner]," +
                    $"        [Val]" +
                    $"    ) VALUES (" +
                    $"        $Year," +
                    $"        $Actor," +
                    $"        $Partner," +
                    $"        $Val" +
                    $"    );";

                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);

                cmd.Prepare();

                for (int c = 1; (c <= NR); c++)
                {
                    for (int r = 1; (r <= NR); r++)
                    {
                        if (bulk[c, r, 1] > 0)
                        {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = c;
                            cmd.Parameters[2].Value = r;
                            cmd.Parameters[3].Value = bulk[c, r, 1];

                            cmd.ExecuteNonQuery();
                        }
                    }
                }

                transaction.Commit();
            }
        }
        /// <summary>
        /// Two-dimensional variant for DYADTARIFFRATEAGR that keeps every non-null cell rather than
        /// only positive ones. A zero written here shows up as a row, whereas the float[,,]
        /// overload would skip it.
        /// </summary>
        public void BulkInsertDYADTARIFFRATEAGR(float?[,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText =
                    $"INSERT INTO [DYADTARIFFRATEAGR] (" +
                    $"        [Year]," +
                    $"        [Actor]," +
                    $"        [Partner]," +
                    $"        [Val]" +
                    $"    ) VALUES (" +
                    $"        $Year," +
                    $"        $Actor," +
                    $"        $Partner," +
                    $"        $Val" +
                    $"    );";

                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);

                cmd.Prepare();

                for (int c = 1; (c <= NR); c++)
                {
                    for (int r = 1; (r <= NR); r++)
                    {
                        if (bulk[c, r] != null)
                        {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = c;
                            cmd.Parameters[2].Value = r;
                            cmd.Parameters[3].Value = bulk[c, r];

                            cmd.ExecuteNonQuery();
                        }
                    }
                }

                transaction.Commit();
            }
        }
        /// <summary>
        /// Reads the same slice index 1 as BulkInsertDYADTARIFFRATEAGR but writes into
        /// DYADTARIFFREVAGR. The method picks no other slice, so different figures must arrive in a
        /// different array.
        /// </summary>
        public void BulkInsertDYADTARIFFREVAGR(float[,,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText =
                    $"INSERT INTO [DYADTARIFFREVAGR] (" +
                    $"        [Year]," +
                    $"        [Actor]," +
                    $"        [Partner]," +
                    $"        [Val]" +
                    $"    ) VALUES (" +
                    $"        $Year," +
                    $"        $Actor," +
                    $"        $Partner," +
                    $"        $Val" +
                    $"    );";

                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);

                cmd.Prepare();

                for (int c = 1; (c <= NR); c++)
                {
                    for (int r = 1; (r <= NR); r++)
                    {
                        if (bulk[c, r, 1] > 0)
                        {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = c;
                            cmd.Parameters[2].Value = r;
                            cmd.Parameters[3].Value = bulk[c, r, 1];

                            cmd.ExecuteNonQuery();
                        }
                    }
                }

                transaction.Commit();
            }
        }
        /// <summary>
        /// Writes slice 2 to DYADTARIFFRATEENE, positive values only, with c as Actor. bulk needs
        /// at least 3 entries in the third dimension.
        /// </summary>
        public void BulkInsertDYADTARIFFRATEENE(float[,,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText =
                    $"INSERT INTO [DYADTARIFFRATEENE] (" +
                    $"        [Year]," +
                    $"        [Actor]," +
                    $"        [Partner]," +
                    $"        [Val]" +
                    $"    ) VALUES (" +
                    $"        $Year," +
                    $"        $Actor," +
                    $"        $Partner," +
                    $"        $Val" +
                    $"    );";

                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);

                cmd.Prepare();

                for (int c = 1; (c <= NR); c++)
                {
                    for (int r = 1; (r <= NR); r++)
                    {
                        if (bulk[c, r, 2] > 0)
                        {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = c;
                            cmd.Parameters[2].Value = r;
                            cmd.Parameters[3].Value = bulk[c, r, 2];

                            cmd.ExecuteNonQuery();
                        }
                    }
                }

                transaction.Commit();
            }
        }
        /// <summary>
        /// Non-null variant for DYADTARIFFRATEENE, with the same orientation of c as Actor and r as
        /// Partner.
        /// </summary>
        public void BulkInsertDYADTARIFFRATEENE(float?[,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText =
                    $"INSERT INTO [DYADTARIFFRATEENE] (" +
                    $"        [Year]," +
                    $"        [Actor]," +
                    $"        [Partner]," +
                    $"        [Val]" +
                    $"    ) VALUES (" +
                    $"        $Year," +
                    $"        $Actor," +
                    $"        $Partner," +
                    $"        $Val" +
                    $"    );";

                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);

                cmd.Prepare();

                for (int c = 1; (c <= NR); c++)
                {
                    for (int r = 1; (r <= NR); r++)
                    {
                        if (bulk[c, r] != null)
                        {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = c;
                            cmd.Parameters[2].Value = r;
                            cmd.Parameters[3].Value = bulk[c, r];

                            cmd.ExecuteNonQuery();
                        }
                    }
                }

                transaction.Commit();
            }
        }
        /// <summary>
        /// Writes slice 2 into DYADTARIFFREVENE, keeping cells above zero with c as Actor and r as
        /// Partner.
        /// </summary>
        public void BulkInsertDYADTARIFFREVENE(float[,,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText =
                    $"INSERT INTO [DYADTARIFFREVENE] (" +
                    $"        [Year]," +
                    $"        [Actor]," +
                    $"        [Partner]," +
                    $"        [Val]" +
                    $"    ) VALUES (" +
                    $"        $Year," +
                    $"        $Actor," +
                    $"        $Partner," +
                    $"        $Val" +
                    $"    );";

                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);

                cmd.Prepare();

                for (int c = 1; (c <= NR); c++)
                {
                    for (int r = 1; (r <= NR); r++)
                    {
                        if (bulk[c, r, 2] > 0)
                        {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = c;
                            cmd.Parameters[2].Value = r;
                            cmd.Parameters[3].Value = bulk[c, r, 2];

                            cmd.ExecuteNonQuery();
                        }
                    }
                }

                transaction.Commit();
            }
        }
        /// <summary>
        /// Writes slice 3 into DYADTARIFFRATEMAT, so the third dimension must have at least 4
        /// entries. For NR = 2, at most four rows are written, one for each positive cell among
        /// bulk[1..2, 1..2, 3].
        /// </summary>
        public void BulkInsertDYADTARIFFRATEMAT(float[,,] bulk, int TimeId, int NR)
        {
            using (var transaction = conn.BeginTransaction())
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText =
                    $"INSERT INTO [DYADTARIFFRATEMAT] (" +
                    $"        [Year]," +
                    $"        [Actor]," +
                    $"        [Partner]," +
                    $"        [Val]" +
                    $"    ) VALUES (" +
                    $"        $Year," +
                    $"        $Actor," +
                    $"        $Partner," +
                    $"        $Val" +
                    $"    );";

                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);

                cmd.Prepare();

                for (int c = 1; (c <= NR); c++)
                {
                    for (int r = 1; (r <= NR); r++)
                    {
                        if (bulk[c, r, 3] > 0)
                        {
                            cmd.Parameters[0].Value = TimeId;
                            cmd.Parameters[1].Value = c;
                            cmd.Parameters[2].Value = r;
                            cmd.Parameters[3].Value = bulk[c, r, 3];

                            cmd.ExecuteNonQuery();
                        }
                    }
                }

                // There is a single commit after the loops, so either every positive cell for this
                // TimeId is stored or, if an insert fails, none are.
                transaction.Commit();
            }
        }
        #endregion
    }
}
