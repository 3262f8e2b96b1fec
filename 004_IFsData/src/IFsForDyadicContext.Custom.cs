/*
 * Writes square matrices of dyadic values into SQLite tables, one row per cell, holding TimeId in
 * the Year column, an actor index, a partner index and the value. Every method takes the same
 * path: it begins a transaction on the shared conn field, prepares one parameterised INSERT, walks
 * rows and columns 1..NR, binds and executes for each cell that passes a filter, and then commits.
 * The overloads taking float?[,] insert every non-null cell. The overloads taking float[,,] read
 * one layer of the third dimension and insert only values greater than zero. Methods for X tables
 * store row i as Actor and column j as Partner, while methods for M tables swap them.
 */
using Microsoft.Data.Sqlite;
using Microsoft.EntityFrameworkCore;

namespace IFs.Data;

/// <summary>
/// Provides methods for bulk insertion of data into the database using optimized SQLite operations.
/// </summary>
/// <remarks>This class extends the functionality of the DbContext to support efficient bulk data insertion into
/// the database's tables. It includes methods for inserting both float and nullable float values into specific columns
/// of the tables. These operations utilize parameterized SQL queries and SQLite transactions to ensure optimal
/// performance and data consistency during bulk operations.</remarks>
internal partial class IFsForDyadicContext : DbContext {

    /// <summary>
    /// Inserts each non-null cell of bulk into MDYAD, with Actor taken from the column index j and
    /// Partner from the row index i, the reverse of the X tables. For NR = 2 and bulk[1, 2] = 0.5,
    /// the row written is (TimeId, 2, 1, 0.5). A null cell writes nothing, while zero or negative
    /// values are still written. bulk must allow indices up to NR in both dimensions, and row and
    /// column 0 are never read.
    /// </summary>
    public void BulkInsertMDYAD(float?[,] bulk, int TimeId, int NR) {

        // The transaction begins before the command is created, because in Microsoft.Data.Sqlite
        // CreateCommand attaches the connection's current transaction to the new command. Running
        // all inserts in one transaction also avoids a separate commit per row. If any insert
        // throws, Commit is skipped and the transaction is disposed uncommitted, so none of this
        // call's rows are kept.
        using var transaction = conn.BeginTransaction();
        using var command = conn.CreateCommand();

        // The named $ placeholders are filled from the parameters added below, so values never go
        // into the SQL text itself.
        command.CommandText =
        @"INSERT INTO [MDYAD] (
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

        // The loop below sets values by position, so these four calls must stay in this order to
        // match Parameters[0] to Parameters[3].
        command.AddParameter("Year", SqliteType.Integer);
        command.AddParameter("Actor", SqliteType.Integer);
        command.AddParameter("Partner", SqliteType.Integer);
        command.AddParameter("Val", SqliteType.Real);
        // The statement is prepared once and reused for every cell, and only the parameter values
        // change between executions.
        command.Prepare();

        // Both loops run from 1 to NR inclusive, so the data is 1-based. NR = 0 inserts nothing
        // but still commits an empty transaction.
        for (int i = 1; i <= NR; i++) {
            for (int j = 1; j <= NR; j++) {
                // HasValue is the only filter here, unlike the float[,,] overloads, which drop
                // values that are not above zero.
                if (bulk[i, j].HasValue) {
                    // TimeId is the same for every row written by one call.
                    command.Parameters[0].Value = TimeId;
                    // The column index goes to Actor and the row index to Partner, and swapping
                    // these two lines would transpose the stored matrix.
                    command.Parameters[1].Value = j;
                    command.Parameters[2].Value = i;
                    // The null-forgiving operator only silences the nullable warning. HasValue was
                    // checked above, so the bound value is the float itself.
                    command.Parameters[3].Value = bulk[i, j]!;
                    command.ExecuteNonQuery();
                }
            }
        }

        // Nothing is saved until this commit. The method does no check for rows already in the
        // table, so calling it twice with the same data inserts the cells twice.
        transaction.Commit();
    }
    /// <summary>
    /// Writes layer 1 of the third dimension of bulk into XDYADAGR, with the row index as Actor and
    /// the column index as Partner. Only values greater than zero are inserted, so zero, negative
    /// and NaN cells are skipped. For bulk[2, 3, 1] = 4 the row is (TimeId, 2, 3, 4), and for
    /// bulk[2, 3, 1] = 0 no row is written. The third dimension must reach at least index 1, and
    /// index 0 there is never read.
    /// </summary>
    public void BulkInsertXDYADAGR(float[,,] bulk, int TimeId, int NR) {

        using var transaction = conn.BeginTransaction();
        using var command = conn.CreateCommand();

        command.CommandText =
        @"INSERT INTO [XDYADAGR] (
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

        for (int i = 1; i <= NR; i++) {
            for (int j = 1; j <= NR; j++) {
                // NaN compares false with > 0, so it is dropped along with zero and negative
                // values.
                if (bulk[i, j, 1] > 0) {
                    command.Parameters[0].Value = TimeId;
                    // X tables keep the matrix as given, with i as Actor and j as Partner.
                    command.Parameters[1].Value = i;
                    command.Parameters[2].Value = j;
                    command.Parameters[3].Value = bulk[i, j, 1];
                    command.ExecuteNonQuery();
                }
            }
        }

        transaction.Commit();
    }
    /// <summary>
    /// This is the nullable form of the XDYADAGR insert. Every non-null cell is written, including
    /// zero and negative values, with i as Actor and j as Partner, so bulk[1, 2] = 0 gives the row
    /// (TimeId, 1, 2, 0).
    /// </summary>
    public void BulkInsertXDYADAGR(float?[,] bulk, int TimeId, int NR) {

        using var transaction = conn.BeginTransaction();
        using var command = conn.CreateCommand();

        command.CommandText =
        @"INSERT INTO [XDYADAGR] (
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

        for (int i = 1; i <= NR; i++) {
            for (int j = 1; j <= NR; j++) {
                if (bulk[i, j].HasValue) {
                    command.Parameters[0].Value = TimeId;
                    command.Parameters[1].Value = i;
                    command.Parameters[2].Value = j;
                    command.Parameters[3].Value = bulk[i, j]!;
                    command.ExecuteNonQuery();
                }
            }
        }

        transaction.Commit();
    }
    /// <summary>
    /// Reads layer 1 like the XDYADAGR overload but writes into MDYADAGR with the indices swapped.
    /// For bulk[3, 1, 1] = 2.5 the row is (TimeId, 1, 3, 2.5), that is Actor 1 and Partner 3.
    /// Values not greater than zero are skipped.
    /// </summary>
    public void BulkInsertMDYADAGR(float[,,] bulk, int TimeId, int NR) {

        using var transaction = conn.BeginTransaction();
        using var command = conn.CreateCommand();

        command.CommandText =
        @"INSERT INTO [MDYADAGR] (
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

        for (int i = 1; i <= NR; i++) {
            for (int j = 1; j <= NR; j++) {
                if (bulk[i, j, 1] > 0) {
                    command.Parameters[0].Value = TimeId;
                    // M tables store the transpose, so column j becomes Actor and row i becomes
                    // Partner.
                    command.Parameters[1].Value = j;
                    command.Parameters[2].Value = i;
                    // The bound value comes from the same layer the filter tested, so changing the
                    // layer number means changing both lines.
                    command.Parameters[3].Value = bulk[i, j, 1];
                    command.ExecuteNonQuery();
                }
            }
        }

        transaction.Commit();
    }

    /// <summary>
    /// This is the nullable form of the MDYADAGR insert. Every non-null cell is written with j as
    /// Actor and i as Partner, including zero and negative values.
    /// </summary>
    public void BulkInsertMDYADAGR(float?[,] bulk, int TimeId, int NR) {

        using var transaction = conn.BeginTransaction();
        using var command = conn.CreateCommand();

        command.CommandText =
        @"INSERT INTO [MDYADAGR] (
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

        for (int i = 1; i <= NR; i++) {
            for (int j = 1; j <= NR; j++) {
                if (bulk[i, j].HasValue) {
                    command.Parameters[0].Value = TimeId;
                    command.Parameters[1].Value = j;
                    command.Parameters[2].Value = i;
                    command.Parameters[3].Value = bulk[i, j]!;
                    command.ExecuteNonQuery();
                }
            }
        }

        transaction.Commit();
    }
    /// <summary>
    /// Follows the same pattern as the float[,,] XDYADAGR overload but reads layer 2 of the third
    /// dimension, so bulk must reach index 2 there. Values not greater than zero are skipped, and i
    /// is Actor while j is Partner.
    /// </summary>
    public void BulkInsertXDYADENE(float[,,] bulk, int TimeId, int NR) {

        using var transaction = conn.BeginTransaction();
        using var command = conn.CreateCommand();

        command.CommandText =
        @"INSERT INTO [XDYADENE] (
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

        for (int i = 1; i <= NR; i++) {
            for (int j = 1; j <= NR; j++) {
                // Layer 2 feeds the ENE tables, while layer 1 feeds AGR, layer 3 feeds MAT and
                // layer 4 feeds MAN.
                if (bulk[i, j, 2] > 0) {
                    command.Parameters[0].Value = TimeId;
                    command.Parameters[1].Value = i;
                    command.Parameters[2].Value = j;
                    command.Parameters[3].Value = bulk[i, j, 2];
                    command.ExecuteNonQuery();
                }
            }
        }

        transaction.Commit();
    }
    /// <summary>
    /// This is the nullable form for XDYADENE. Every non-null cell is written, with the row index
    /// as Actor and the column index as Partner.
    /// </summary>
    public void BulkInsertXDYADENE(float?[,] bulk, int TimeId, int NR) {

        using var transaction = conn.BeginTransaction();
        using var command = conn.CreateCommand();

        command.CommandText =
        @"INSERT INTO [XDYADENE] (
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

        for (int i = 1; i <= NR; i++) {
            for (int j = 1; j <= NR; j++) {
                if (bulk[i, j].HasValue) {
                    command.Parameters[0].Value = TimeId;
                    command.Parameters[1].Value = i;
                    command.Parameters[2].Value = j;
                    command.Parameters[3].Value = bulk[i, j]!;
                    command.ExecuteNonQuery();
                }
            }
        }

        transaction.Commit();
    }
    /// <summary>
    /// Reads layer 2 into MDYADENE with the indices swapped, so bulk[1, 4, 2] = 7 gives (TimeId, 4,
    /// 1, 7). Cells not greater than zero are skipped.
    /// </summary>
    public void BulkInsertMDYADENE(float[,,] bulk, int TimeId, int NR) {

        using var transaction = conn.BeginTransaction();
        using var command = conn.CreateCommand();

        command.CommandText =
        @"INSERT INTO [MDYADENE] (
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

        for (int i = 1; i <= NR; i++) {
            for (int j = 1; j <= NR; j++) {
                if (bulk[i, j, 2] > 0) {
                    command.Parameters[0].Value = TimeId;
                    command.Parameters[1].Value = j;
                    command.Parameters[2].Value = i;
                    command.Parameters[3].Value = bulk[i, j, 2];
                    command.ExecuteNonQuery();
                }
            }
        }

        transaction.Commit();
    }

    /// <summary>
    /// This is the nullable form for MDYADENE. Each non-null cell is written with the column index
    /// as Actor and the row index as Partner.
    /// </summary>
    public void BulkInsertMDYADENE(float?[,] bulk, int TimeId, int NR) {

        using var transaction = conn.BeginTransaction();
        using var command = conn.CreateCommand();

        command.CommandText =
        @"INSERT INTO [MDYADENE] (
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

        for (int i = 1; i <= NR; i++) {
            for (int j = 1; j <= NR; j++) {
                if (bulk[i, j].HasValue) {
                    command.Parameters[0].Value = TimeId;
                    command.Parameters[1].Value = j;
                    command.Parameters[2].Value = i;
                    command.Parameters[3].Value = bulk[i, j]!;
                    command.ExecuteNonQuery();
                }
            }
        }

        transaction.Commit();
    }
    /// <summary>
    /// Reads layer 3 of the third dimension into XDYADMAT, with i as Actor and j as Partner. The
    /// third dimension must reach index 3, and values not greater than zero are skipped.
    /// </summary>
    public void BulkInsertXDYADMAT(float[,,] bulk, int TimeId, int NR) {

        using var transaction = conn.BeginTransaction();
        using var command = conn.CreateCommand();

        command.CommandText =
        @"INSERT INTO [XDYADMAT] (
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

        for (int i = 1; i <= NR; i++) {
            for (int j = 1; j <= NR; j++) {
                if (bulk[i, j, 3] > 0) {
                    command.Parameters[0].Value = TimeId;
                    command.Parameters[1].Value = i;
                    command.Parameters[2].Value = j;
                    command.Parameters[3].Value = bulk[i, j, 3];
                    command.ExecuteNonQuery();
                }
            }
        }

        transaction.Commit();
    }

    /// <summary>
    /// This is the nullable form for XDYADMAT. Any non-null cell, zero included, is written with i
    /// as Actor and j as Partner.
    /// </summary>
    public void BulkInsertXDYADMAT(float?[,] bulk, int TimeId, int NR) {

        using var transaction = conn.BeginTransaction();
        using var command = conn.CreateCommand();

        command.CommandText =
        @"INSERT INTO [XDYADMAT] (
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

        for (int i = 1; i <= NR; i++) {
            for (int j = 1; j <= NR; j++) {
                if (bulk[i, j].HasValue) {
                    command.Parameters[0].Value = TimeId;
                    command.Parameters[1].Value = i;
                    command.Parameters[2].Value = j;
                    command.Parameters[3].Value = bulk[i, j]!;
                    command.ExecuteNonQuery();
                }
            }
        }

        transaction.Commit();
    }

    /// <summary>
    /// Reads layer 3 into MDYADMAT with the indices swapped, so bulk[2, 5, 3] = 1 gives (TimeId, 5,
    /// 2, 1). Cells not greater than zero are skipped.
    /// </summary>
    public void BulkInsertMDYADMAT(float[,,] bulk, int TimeId, int NR) {

        using var transaction = conn.BeginTransaction();
        using var command = conn.CreateCommand();

        command.CommandText =
        @"INSERT INTO [MDYADMAT] (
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

        for (int i = 1; i <= NR; i++) {
            for (int j = 1; j <= NR; j++) {
                if (bulk[i, j, 3] > 0) {
                    command.Parameters[0].Value = TimeId;
                    command.Parameters[1].Value = j;
                    command.Parameters[2].Value = i;
                    command.Parameters[3].Value = bulk[i, j, 3];
                    command.ExecuteNonQuery();
                }
            }
        }

        transaction.Commit();
    }

    /// <summary>
    /// This is the nullable form for MDYADMAT. Each non-null cell is written with j as Actor and i
    /// as Partner.
    /// </summary>
    public void BulkInsertMDYADMAT(float?[,] bulk, int TimeId, int NR) {

        using var transaction = conn.BeginTransaction();
        using var command = conn.CreateCommand();

        command.CommandText =
        @"INSERT INTO [MDYADMAT] (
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

        for (int i = 1; i <= NR; i++) {
            for (int j = 1; j <= NR; j++) {
                if (bulk[i, j].HasValue) {
                    command.Parameters[0].Value = TimeId;
                    command.Parameters[1].Value = j;
                    command.Parameters[2].Value = i;
                    command.Parameters[3].Value = bulk[i, j]!;
                    command.ExecuteNonQuery();
                }
            }
        }

        transaction.Commit();
    }
    /// <summary>
    /// Reads layer 4 of the third dimension into XDYADMAN, with i as Actor and j as Partner. bulk
    /// needs a third dimension reaching index 4, and values not greater than zero are skipped.
    /// </summary>
    public void BulkInsertXDYADMAN(float[,,] bulk, int TimeId, int NR) {

        using var transaction = conn.BeginTransaction();
        using var command = conn.CreateCommand();

        command.CommandText =
        @"INSERT INTO [XDYADMAN] (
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

        for (int i = 1; i <= NR; i++) {
            for (int j = 1; j <= NR; j++) {
                if (bulk[i, j, 4] > 0) {
                    command.Parameters[0].Value = TimeId;
                    command.Parameters[1].Value = i;
                    command.Parameters[2].Value = j;
                    command.Parameters[3].Value = bulk[i, j, 4];
                    command.ExecuteNonQuery();
                }
            }
        }

        transaction.Commit();
    }
    /// <summary>
    /// This is the nullable form for XDYADMAN. Every non-null cell is written with the row index as
    /// Actor and the column index as Partner.
    /// </summary>
    public void BulkInsertXDYADMAN(float?[,] bulk, int TimeId, int NR) {

        using var transaction = conn.BeginTransaction();
        using var command = conn.CreateCommand();

        command.CommandText =
        @"INSERT INTO [XDYADMAN] (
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

        for (int i = 1; i <= NR; i++) {
            for (int j = 1; j <= NR; j++) {
                if (bulk[i, j].HasValue) {
                    command.Parameters[0].Value = TimeId;
                    command.Parameters[1].Value = i;
                    command.Parameters[2].Value = j;
                    command.Parameters[3].Value = bulk[i, j]!;
                    command.ExecuteNonQuery();
                }
            }
        }

        transaction.Commit();
    }
    /// <summary>
    /// Reads layer 4 into MDYADMAN with the indices swapped, so Actor is the column index j and
    /// Partner the row index i. Only values greater than zero are written, so bulk[4, 2, 4] = 0.1
    /// gives (TimeId, 2, 4, 0.1).
    /// </summary>
    public void BulkInsertMDYADMAN(float[,,] bulk, int TimeId, int NR) {

        using var transaction = conn.BeginTransaction();
        using var command = conn.CreateCommand();

        command.CommandText =
        @"INSERT INTO [MDYADMAN] (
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

        for (int i = 1; i <= NR; i++) {
            for (int j = 1; j <= NR; j++) {
                if (bulk[i, j, 4] > 0) {
                    command.Parameters[0].Value = TimeId;
                    command.Parameters[1].Value = j;
                    command.Parameters[2].Value = i;
                    command.Parameters[3].Value = bulk[i, j, 4];
                    command.ExecuteNonQuery();
                }
            }
        }

        // As in every method here, the rows are kept only after this commit. An exception from any
        // insert leaves them uncommitted when the using declarations dispose the transaction.
        transaction.Commit();
    }
}
