/*
 * Copies dyadic matrices held in memory into SQLite tables, writing one row of Year, Actor,
 * Partner and Val per stored pair. Every method takes the same path on the shared connection conn:
 * it opens a transaction, prepares one four-parameter INSERT, walks rows and columns 1..NR, skips
 * cells that hold no data, rebinds and executes per cell, and commits once at the end. The
 * overloads differ only in element type and skip rule. float?[,] arrays skip nulls; float[,] and
 * float[,,] arrays skip anything not greater than zero, and the 3D ones read one fixed slice of
 * the third index. Tables whose names start with M are written transposed, with the column index
 * stored as Actor.
 */
using Microsoft.Data.Sqlite;
using Microsoft.EntityFrameworkCore;

namespace IFs.Data;

#region SqliteDataContext

internal partial class IFsForDyadicContext : DbContext
{
    /// <summary>
    /// Writes each non-null cell of a 1-based NR-by-NR matrix into MDYADFDI, with TimeId as Year
    /// for every row. Index 0 of both dimensions is never read, so the array needs at least NR+1
    /// rows and columns. Otherwise the loop throws IndexOutOfRangeException part-way and the
    /// uncommitted transaction is discarded on dispose.
    /// </summary>
    public void BulkInsertMDYADFDI(float?[,] bulk, int TimeId, int NR)
    {
        // One transaction around all inserts makes the batch all-or-nothing and avoids a separate
        // commit per row. Commit is reached only if every ExecuteNonQuery succeeds.
        using (var transaction = conn.BeginTransaction())
        {
            using (var cmd = conn.CreateCommand())
            {
                // The $-prefixed names are SQLite named parameters bound below, so values never
                // pass through string formatting.
                cmd.CommandText = @"INSERT INTO [MDYADFDI] (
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
                // The order of these four calls fixes the positions 0–3 that the loop uses to
                // rebind values. Reordering them would put years, indices and values into the
                // wrong columns.
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);
                // The statement is prepared once so that each cell only rebinds values and
                // re-executes it, without parsing the SQL again.
                cmd.Prepare();

                // Both loops start at 1 and include NR, matching the 1-based indexing used for
                // actors throughout these methods.
                for (int a = 1; a <= NR; a++)
                {
                    for (int b = 1; b <= NR; b++)
                    {
                        // A null marks a pair with no value. Such a pair gets no row at all, not a
                        // row with a NULL Val.
                        if (bulk[a, b] == null) 
                        {
                            continue;
                        }
                        cmd.Parameters[0].Value = TimeId; 
                        // Transposed: column index b becomes Actor and row index a becomes
                        // Partner. For example, bulk[2,5] is stored as Actor 5, Partner 2.
                        cmd.Parameters[1].Value = b; 
                        cmd.Parameters[2].Value = a; 
                        cmd.Parameters[3].Value = bulk[a, b]; 
                        cmd.ExecuteNonQuery();
                    }
                }


                // With NR of zero or less neither loop runs, and an empty transaction is
                // committed.
                transaction.Commit();
            }
        }
    }

    
    /// <summary>
    /// Stores only slice 3 of the third dimension into XDYADAID, so that dimension needs a length
    /// of at least 4. Cells whose slice-3 value is not positive produce no row.
    /// </summary>
    public void BulkInsertXDYADAID(float[,,] bulk, int TimeId, int NR)
    {
        using (var transaction = conn.BeginTransaction())
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO [XDYADAID] (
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
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);
                cmd.Prepare();

                for (int a = 1; a <= NR; a++)
                {
                    for (int b = 1; b <= NR; b++)
                    {
                        // The negated comparison skips zero, negatives and NaN alike, because NaN
                        // > 0 is false. Writing the test as bulk[a, b, 3] <= 0 would let NaN
                        // values through.
                        if (!(bulk[a, b, 3] > 0)) 
                        {
                            continue;
                        }
                        cmd.Parameters[0].Value = TimeId; 
                        // X tables keep the array's orientation: bulk[2,5,3] becomes Actor 2,
                        // Partner 5.
                        cmd.Parameters[1].Value = a; 
                        cmd.Parameters[2].Value = b; 
                        cmd.Parameters[3].Value = bulk[a, b, 3]; 
                        cmd.ExecuteNonQuery();
                    }
                }


                transaction.Commit();
            }
        }
    }

    
    /// <summary>
    /// Same table and orientation as the float[,,] overload, but the only skip is null, so zero and
    /// negative values are written. For example, a cell holding 0 yields a row with Val 0 here,
    /// while the 3D overload would leave it out.
    /// </summary>
    public void BulkInsertXDYADAID(float?[,] bulk, int TimeId, int NR)
    {
        using (var transaction = conn.BeginTransaction())
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO [XDYADAID] (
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
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);
                cmd.Prepare();

                for (int a = 1; a <= NR; a++)
                {
                    for (int b = 1; b <= NR; b++)
                    {
                        // Only null is filtered, so any non-null value, including NaN, reaches the
                        // Real parameter.
                        if (bulk[a, b] == null) 
                        {
                            continue;
                        }
                        cmd.Parameters[0].Value = TimeId; 
                        cmd.Parameters[1].Value = a; 
                        cmd.Parameters[2].Value = b; 
                        // The nullable value is non-null at this point, so the parameter always
                        // receives a float and never a null.
                        cmd.Parameters[3].Value = bulk[a, b]; 
                        cmd.ExecuteNonQuery();
                    }
                }


                transaction.Commit();
            }
        }
    }

    
    /// <summary>
    /// Writes slice 3 of the third dimension into MDYADAID, transposed like MDYADFDI and limited to
    /// positive values. The third dimension must therefore have a length of at least 4.
    /// </summary>
    public void BulkInsertMDYADAID(float[,,] bulk, int TimeId, int NR)
    {
        using (var transaction = conn.BeginTransaction())
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO [MDYADAID] (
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
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);
                cmd.Prepare();

                for (int a = 1; a <= NR; a++)
                {
                    for (int b = 1; b <= NR; b++)
                    {
                        // Zero, negative and NaN entries in slice 3 are all skipped by the same
                        // negated test used for the X tables.
                        if (!(bulk[a, b, 3] > 0)) 
                        {
                            continue;
                        }
                        cmd.Parameters[0].Value = TimeId; 
                        // Row and column are swapped relative to XDYADAID: the same bulk[2,5,3]
                        // written there as Actor 2, Partner 5 lands here as Actor 5, Partner 2.
                        cmd.Parameters[1].Value = b; 
                        cmd.Parameters[2].Value = a; 
                        cmd.Parameters[3].Value = bulk[a, b, 3]; 
                        cmd.ExecuteNonQuery();
                    }
                }


                transaction.Commit();
            }
        }
    }

    
    /// <summary>
    /// Nullable counterpart for MDYADAID. It keeps the transposition but writes every non-null
    /// value, including zero and negatives.
    /// </summary>
    public void BulkInsertMDYADAID(float?[,] bulk, int TimeId, int NR)
    {
        using (var transaction = conn.BeginTransaction())
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO [MDYADAID] (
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
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);
                cmd.Prepare();

                for (int a = 1; a <= NR; a++)
                {
                    for (int b = 1; b <= NR; b++)
                    {
                        if (bulk[a, b] == null) 
                        {
                            continue;
                        }
                        cmd.Parameters[0].Value = TimeId; 
                        // The swap matters for matching rows between tables: this table's Actor is
                        // the array's column, unlike the X and DYAD tables.
                        cmd.Parameters[1].Value = b; 
                        cmd.Parameters[2].Value = a; 
                        cmd.Parameters[3].Value = bulk[a, b]; 
                        cmd.ExecuteNonQuery();
                    }
                }


                transaction.Commit();
            }
        }
    }

    
    /// <summary>
    /// Reads slice 5 of the third dimension rather than slice 3, so the array's third length must
    /// be at least 6. A shorter array throws on the first cell that passes the row and column
    /// bounds.
    /// </summary>
    public void BulkInsertXDYADLOR(float[,,] bulk, int TimeId, int NR)
    {
        using (var transaction = conn.BeginTransaction())
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO [XDYADLOR] (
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
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);
                cmd.Prepare();

                for (int a = 1; a <= NR; a++)
                {
                    for (int b = 1; b <= NR; b++)
                    {
                        // Only strictly positive slice-5 values become rows. A cell with bulk[a,
                        // b, 5] of 0.0 is absent from XDYADLOR, not stored as zero.
                        if (!(bulk[a, b, 5] > 0)) 
                        {
                            continue;
                        }
                        cmd.Parameters[0].Value = TimeId; 
                        // Untransposed orientation, as in the other X tables: Actor is the row
                        // index a.
                        cmd.Parameters[1].Value = a; 
                        cmd.Parameters[2].Value = b; 
                        cmd.Parameters[3].Value = bulk[a, b, 5]; 
                        cmd.ExecuteNonQuery();
                    }
                }


                transaction.Commit();
            }
        }
    }

    
    /// <summary>
    /// Nullable overload for XDYADLOR. It keeps a's orientation and writes every non-null cell
    /// regardless of sign.
    /// </summary>
    public void BulkInsertXDYADLOR(float?[,] bulk, int TimeId, int NR)
    {
        using (var transaction = conn.BeginTransaction())
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO [XDYADLOR] (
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
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);
                cmd.Prepare();

                for (int a = 1; a <= NR; a++)
                {
                    for (int b = 1; b <= NR; b++)
                    {
                        if (bulk[a, b] == null) 
                        {
                            continue;
                        }
                        cmd.Parameters[0].Value = TimeId; 
                        cmd.Parameters[1].Value = a; 
                        cmd.Parameters[2].Value = b; 
                        cmd.Parameters[3].Value = bulk[a, b]; 
                        cmd.ExecuteNonQuery();
                    }
                }


                transaction.Commit();
            }
        }
    }

    
    /// <summary>
    /// Slice-5 counterpart for MDYADLOR. It needs a third-dimension length of at least 6, skips
    /// non-positive values and stores the pair transposed.
    /// </summary>
    public void BulkInsertMDYADLOR(float[,,] bulk, int TimeId, int NR)
    {
        using (var transaction = conn.BeginTransaction())
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO [MDYADLOR] (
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
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);
                cmd.Prepare();

                for (int a = 1; a <= NR; a++)
                {
                    for (int b = 1; b <= NR; b++)
                    {
                        if (!(bulk[a, b, 5] > 0)) 
                        {
                            continue;
                        }
                        cmd.Parameters[0].Value = TimeId; 
                        // Transposed as in every M table: bulk[3,7,5] is written as Actor 7,
                        // Partner 3.
                        cmd.Parameters[1].Value = b; 
                        cmd.Parameters[2].Value = a; 
                        cmd.Parameters[3].Value = bulk[a, b, 5]; 
                        cmd.ExecuteNonQuery();
                    }
                }


                transaction.Commit();
            }
        }
    }

    
    /// <summary>
    /// Nullable overload for MDYADLOR. It writes any non-null value and swaps row and column into
    /// Actor and Partner.
    /// </summary>
    public void BulkInsertMDYADLOR(float?[,] bulk, int TimeId, int NR)
    {
        using (var transaction = conn.BeginTransaction())
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO [MDYADLOR] (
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
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);
                cmd.Prepare();

                for (int a = 1; a <= NR; a++)
                {
                    for (int b = 1; b <= NR; b++)
                    {
                        if (bulk[a, b] == null) 
                        {
                            continue;
                        }
                        cmd.Parameters[0].Value = TimeId; 
                        // Only the Actor/Partner assignment differs from the XDYADLOR nullable
                        // overload, so the two tables hold the same matrix in opposite orientation
                        // when fed the same array.
                        cmd.Parameters[1].Value = b; 
                        cmd.Parameters[2].Value = a; 
                        cmd.Parameters[3].Value = bulk[a, b]; 
                        cmd.ExecuteNonQuery();
                    }
                }


                transaction.Commit();
            }
        }
    }

    
    /// <summary>
    /// Writes a plain 2D matrix into DYADALLIANCE, keeping the array's orientation. Only positive
    /// cells produce rows.
    /// </summary>
    public void BulkInsertDYADALLIANCE(float[,] bulk, int TimeId, int NR)
    {
        using (var transaction = conn.BeginTransaction())
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO [DYADALLIANCE] (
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
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);
                cmd.Prepare();

                for (int a = 1; a <= NR; a++)
                {
                    for (int b = 1; b <= NR; b++)
                    {
                        // A non-nullable array has no null marker, so zero serves as 'no entry'.
                        // Zero, negatives and NaN are all left out.
                        if (!(bulk[a, b] > 0)) 
                        {
                            continue;
                        }
                        cmd.Parameters[0].Value = TimeId; 
                        cmd.Parameters[1].Value = a; 
                        cmd.Parameters[2].Value = b; 
                        cmd.Parameters[3].Value = bulk[a, b]; 
                        cmd.ExecuteNonQuery();
                    }
                }


                transaction.Commit();
            }
        }
    }

    
    /// <summary>
    /// Nullable overload for DYADALLIANCE. Here zero is a real value and is written, and only null
    /// cells are skipped.
    /// </summary>
    public void BulkInsertDYADALLIANCE(float?[,] bulk, int TimeId, int NR)
    {
        using (var transaction = conn.BeginTransaction())
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO [DYADALLIANCE] (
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
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);
                cmd.Prepare();

                for (int a = 1; a <= NR; a++)
                {
                    for (int b = 1; b <= NR; b++)
                    {
                        if (bulk[a, b] == null) 
                        {
                            continue;
                        }
                        cmd.Parameters[0].Value = TimeId; 
                        cmd.Parameters[1].Value = a; 
                        cmd.Parameters[2].Value = b; 
                        cmd.Parameters[3].Value = bulk[a, b]; 
                        cmd.ExecuteNonQuery();
                    }
                }


                transaction.Commit();
            }
        }
    }

    
    /// <summary>
    /// Writes a 2D matrix into DYADIGO using the positive-only rule and the untransposed Actor = a,
    /// Partner = b layout.
    /// </summary>
    public void BulkInsertDYADIGO(float[,] bulk, int TimeId, int NR)
    {
        using (var transaction = conn.BeginTransaction())
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO [DYADIGO] (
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
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);
                cmd.Prepare();

                for (int a = 1; a <= NR; a++)
                {
                    for (int b = 1; b <= NR; b++)
                    {
                        // For example, with NR = 2 and values {{_,1.5,0},{_,0,-1}} at rows 1–2
                        // (index 0 unused), only bulk[1,1] = 1.5 passes, giving one row: Actor 1,
                        // Partner 1, Val 1.5.
                        if (!(bulk[a, b] > 0)) 
                        {
                            continue;
                        }
                        cmd.Parameters[0].Value = TimeId; 
                        cmd.Parameters[1].Value = a; 
                        cmd.Parameters[2].Value = b; 
                        cmd.Parameters[3].Value = bulk[a, b]; 
                        cmd.ExecuteNonQuery();
                    }
                }


                transaction.Commit();
            }
        }
    }

    
    /// <summary>
    /// Nullable overload for DYADIGO, writing all non-null cells including zero and negatives.
    /// </summary>
    public void BulkInsertDYADIGO(float?[,] bulk, int TimeId, int NR)
    {
        using (var transaction = conn.BeginTransaction())
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO [DYADIGO] (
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
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);
                cmd.Prepare();

                for (int a = 1; a <= NR; a++)
                {
                    for (int b = 1; b <= NR; b++)
                    {
                        if (bulk[a, b] == null) 
                        {
                            continue;
                        }
                        cmd.Parameters[0].Value = TimeId; 
                        cmd.Parameters[1].Value = a; 
                        cmd.Parameters[2].Value = b; 
                        cmd.Parameters[3].Value = bulk[a, b]; 
                        cmd.ExecuteNonQuery();
                    }
                }


                transaction.Commit();
            }
        }
    }

    
    /// <summary>
    /// Writes a 2D matrix into DYADTREATY with the positive-only filter. Row index becomes Actor
    /// and column index becomes Partner.
    /// </summary>
    public void BulkInsertDYADTREATY(float[,] bulk, int TimeId, int NR)
    {
        using (var transaction = conn.BeginTransaction())
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO [DYADTREATY] (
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
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);
                cmd.Prepare();

                for (int a = 1; a <= NR; a++)
                {
                    for (int b = 1; b <= NR; b++)
                    {
                        // Calling this twice with the same TimeId issues the inserts again. No
                        // existing rows are checked or replaced by this method.
                        if (!(bulk[a, b] > 0)) 
                        {
                            continue;
                        }
                        cmd.Parameters[0].Value = TimeId; 
                        cmd.Parameters[1].Value = a; 
                        cmd.Parameters[2].Value = b; 
                        cmd.Parameters[3].Value = bulk[a, b]; 
                        cmd.ExecuteNonQuery();
                    }
                }


                transaction.Commit();
            }
        }
    }

    
    /// <summary>
    /// Nullable overload for DYADTREATY. Null is the only skip, so a zero cell yields a row with
    /// Val 0.
    /// </summary>
    public void BulkInsertDYADTREATY(float?[,] bulk, int TimeId, int NR)
    {
        using (var transaction = conn.BeginTransaction())
        {
            using (var cmd = conn.CreateCommand())
            {
                cmd.CommandText = @"INSERT INTO [DYADTREATY] (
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
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);
                cmd.Prepare();

                for (int a = 1; a <= NR; a++)
                {
                    for (int b = 1; b <= NR; b++)
                    {
                        if (bulk[a, b] == null) 
                        {
                            continue;
                        }
                        cmd.Parameters[0].Value = TimeId; 
                        cmd.Parameters[1].Value = a; 
                        cmd.Parameters[2].Value = b; 
                        cmd.Parameters[3].Value = bulk[a, b]; 
                        cmd.ExecuteNonQuery();
                    }
                }


                transaction.Commit();
            }
        }
    }

    
    /// <summary>
    /// Writes a 2D matrix into DYADMILMSTOCK, untransposed and positive-only; this is the only
    /// overload for that table. A pair with value 0 leaves no row, so zero and absence look the
    /// same in what this method writes.
    /// </summary>
    public void BulkInsertDYADMILMSTOCK(float[,] bulk, int TimeId, int NR)
    {
        using (var transaction = conn.BeginTransaction())
        {
            using (var cmd = conn.CreateCommand())
            {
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
                cmd.AddParameter("Year", SqliteType.Integer);
                cmd.AddParameter("Actor", SqliteType.Integer);
                cmd.AddParameter("Partner", SqliteType.Integer);
                cmd.AddParameter("Val", SqliteType.Real);
                cmd.Prepare();

                for (int a = 1; a <= NR; a++)
                {
                    for (int b = 1; b <= NR; b++)
                    {
                        // NaN and negative values are dropped here along with zero, because the
                        // test is the negation of a strict greater-than comparison.
                        if (!(bulk[a, b] > 0)) 
                        {
                            continue;
                        }
                        cmd.Parameters[0].Value = TimeId; 
                        cmd.Parameters[1].Value = a; 
                        cmd.Parameters[2].Value = b; 
                        cmd.Parameters[3].Value = bulk[a, b]; 
                        cmd.ExecuteNonQuery();
                    }
                }


                // All rows for this TimeId become visible together at this commit. An exception
                // before it leaves none of them written.
                transaction.Commit();
            }
        }
    }
}

#endregion
