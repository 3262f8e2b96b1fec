/*
 * Copies grids of per-pair values into database tables, one row per (Year, Actor, Partner, Val),
 * through a set of near-identical bulk-insert methods on the shared connection in conn. Each
 * method opens a transaction, prepares one parameterized INSERT, walks indices 1..NR in both
 * dimensions, binds values cell by cell and commits once at the end. The overloads differ by input
 * shape. A float[,,] overload reads one fixed third-index slice and keeps only positive cells, a
 * float?[,] overload keeps every non-null cell, and the float[,] overload keeps every cell.
 * Methods whose table names begin with M store each pair with Actor and Partner swapped.
 */
namespace IFs.Data {
	using Microsoft.EntityFrameworkCore;

	internal partial class IFsForDyadicContext : DbContext {

		/// <summary>
		/// Writes every non-null cell of bulk into DYADTRADECOMPLEMENTMAT, with TimeId as the Year.
		/// Index 0 of both dimensions is never read, so bulk must be at least (NR+1) by (NR+1), or
		/// the loop throws IndexOutOfRangeException after some rows have already been sent. An NR
		/// of zero or less inserts nothing and commits an empty transaction.
		/// </summary>
		public void BulkInsertDYADTRADECOMPLEMENTMAT(float?[,] bulk, int TimeId, int NR) {

			// All inserts share one transaction so the grid is committed as a unit. If any
			// ExecuteNonQuery throws, the using declaration disposes the transaction without
			// Commit, which rolls back the rows already sent in this call.
			using var transaction = this.conn.BeginTransaction();

			using var cmd = this.conn.CreateCommand();
			// The $-prefixed names in the SQL must match the names given to AddParameter below,
			// without the prefix.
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
			// The four parameters are later addressed by position 0 to 3, so their order here must
			// stay Year, Actor, Partner, Val. Reordering them would write values into the wrong
			// columns without any error.
			cmd.AddParameter("Year", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Actor", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Partner", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Val", Microsoft.Data.Sqlite.SqliteType.Real);
			// Prepared once and reused for every cell; only the parameter values change inside the
			// loops.
			cmd.Prepare();

			// Row-major walk: the first index fromR becomes Actor and the second index toR becomes
			// Partner. For NR = 3 the cells visited are (1,1), (1,2), (1,3), (2,1) and so on, nine
			// in all.
			for (int fromR = 1; fromR <= NR; fromR++) {
				for (int toR = 1; toR <= NR; toR++) {
					// Null marks a cell with no value. Zero and negative values are not filtered
					// and are stored as they are.
					if (!(bulk[fromR, toR] is null)) {
						cmd.Parameters[0].Value = TimeId;
						cmd.Parameters[1].Value = fromR;
						cmd.Parameters[2].Value = toR;
						// Because nulls were excluded above, Val is never written as NULL here.
						cmd.Parameters[3].Value = bulk[fromR, toR];
						cmd.ExecuteNonQuery();
					}
				}
			}
			// Reached only when every selected cell was inserted without an exception.
			transaction.Commit();
		}

		/// <summary>
		/// Inserts slice 4 of the third dimension of bulk into DYADTRADECOMPLEMENTMAN. Only third
		/// index 4 is read, so that dimension needs a length of at least 5. Example: bulk[2,5,4] =
		/// 0.3 gives the row (TimeId, 2, 5, 0.3), while bulk[2,5,4] = 0 or -1 gives no row.
		/// </summary>
		public void BulkInsertDYADTRADECOMPLEMENTMAN(float[,,] bulk, int TimeId, int NR) {

			using var transaction = this.conn.BeginTransaction();

			using var cmd = this.conn.CreateCommand();
			cmd.CommandText = @"INSERT INTO [DYADTRADECOMPLEMENTMAN] (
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
			cmd.AddParameter("Year", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Actor", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Partner", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Val", Microsoft.Data.Sqlite.SqliteType.Real);
			cmd.Prepare();

			for (int fromR = 1; fromR <= NR; fromR++) {
				for (int toR = 1; toR <= NR; toR++) {
					// A NaN cell also fails this comparison and is skipped, as is any zero or
					// negative value.
					if (bulk[fromR, toR, 4] > 0) {
						//insert only >0 values
						cmd.Parameters[0].Value = TimeId;
						cmd.Parameters[1].Value = fromR;
						cmd.Parameters[2].Value = toR;
						cmd.Parameters[3].Value = bulk[fromR, toR, 4];
						cmd.ExecuteNonQuery();
					}
				}
			}
			transaction.Commit();
		}

		/// <summary>
		/// Writes to the same table as the float[,,] overload above, but takes a two-dimensional
		/// grid. It keeps every non-null cell, including zero and negative values, instead of
		/// filtering on sign.
		/// </summary>
		public void BulkInsertDYADTRADECOMPLEMENTMAN(float?[,] bulk, int TimeId, int NR) {

			using var transaction = this.conn.BeginTransaction();

			using var cmd = this.conn.CreateCommand();
			cmd.CommandText = @"INSERT INTO [DYADTRADECOMPLEMENTMAN] (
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
			cmd.AddParameter("Year", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Actor", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Partner", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Val", Microsoft.Data.Sqlite.SqliteType.Real);
			cmd.Prepare();

			for (int fromR = 1; fromR <= NR; fromR++) {
				for (int toR = 1; toR <= NR; toR++) {
					if (!(bulk[fromR, toR] is null)) {
						cmd.Parameters[0].Value = TimeId;
						cmd.Parameters[1].Value = fromR;
						cmd.Parameters[2].Value = toR;
						cmd.Parameters[3].Value = bulk[fromR, toR];
						cmd.ExecuteNonQuery();
					}
				}
			}
			transaction.Commit();
		}

		/// <summary>
		/// Inserts slice 5 of the third dimension into DYADTRADECOMPLEMENTSER under the same
		/// positive-only rule as the MAN overload. The third dimension must reach index 5.
		/// </summary>
		public void BulkInsertDYADTRADECOMPLEMENTSER(float[,,] bulk, int TimeId, int NR) {

			using var transaction = this.conn.BeginTransaction();

			using var cmd = this.conn.CreateCommand();
			cmd.CommandText = @"INSERT INTO [DYADTRADECOMPLEMENTSER] (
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
			cmd.AddParameter("Year", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Actor", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Partner", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Val", Microsoft.Data.Sqlite.SqliteType.Real);
			cmd.Prepare();

			for (int fromR = 1; fromR <= NR; fromR++) {
				for (int toR = 1; toR <= NR; toR++) {
					// Cells whose slice-5 value is zero, negative or NaN produce no row.
					if (bulk[fromR, toR, 5] > 0) {
						//insert only >0 values
						cmd.Parameters[0].Value = TimeId;
						cmd.Parameters[1].Value = fromR;
						cmd.Parameters[2].Value = toR;
						cmd.Parameters[3].Value = bulk[fromR, toR, 5];
						cmd.ExecuteNonQuery();
					}
				}
			}
			transaction.Commit();
		}

		/// <summary>
		/// Inserts the non-null cells of a two-dimensional grid into DYADTRADECOMPLEMENTSER
		/// unchanged, with fromR as Actor and toR as Partner.
		/// </summary>
		public void BulkInsertDYADTRADECOMPLEMENTSER(float?[,] bulk, int TimeId, int NR) {

			using var transaction = this.conn.BeginTransaction();

			using var cmd = this.conn.CreateCommand();
			cmd.CommandText = @"INSERT INTO [DYADTRADECOMPLEMENTSER] (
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
			cmd.AddParameter("Year", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Actor", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Partner", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Val", Microsoft.Data.Sqlite.SqliteType.Real);
			cmd.Prepare();

			for (int fromR = 1; fromR <= NR; fromR++) {
				for (int toR = 1; toR <= NR; toR++) {
					if (!(bulk[fromR, toR] is null)) {
						cmd.Parameters[0].Value = TimeId;
						cmd.Parameters[1].Value = fromR;
						cmd.Parameters[2].Value = toR;
						cmd.Parameters[3].Value = bulk[fromR, toR];
						cmd.ExecuteNonQuery();
					}
				}
			}
			transaction.Commit();
		}

		/// <summary>
		/// Stores every non-null cell of bulk into DYADTRADEAGREEMENTINDEX, keeping zero and
		/// negative values.
		/// </summary>
		public void BulkInsertDYADTRADEAGREEMENTINDEX(float?[,] bulk, int TimeId, int NR) {

			using var transaction = this.conn.BeginTransaction();

			using var cmd = this.conn.CreateCommand();
			cmd.CommandText = @"INSERT INTO [DYADTRADEAGREEMENTINDEX] (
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
			cmd.AddParameter("Year", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Actor", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Partner", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Val", Microsoft.Data.Sqlite.SqliteType.Real);
			cmd.Prepare();

			for (int fromR = 1; fromR <= NR; fromR++) {
				for (int toR = 1; toR <= NR; toR++) {
					if (!(bulk[fromR, toR] is null)) {
						cmd.Parameters[0].Value = TimeId;
						cmd.Parameters[1].Value = fromR;
						cmd.Parameters[2].Value = toR;
						cmd.Parameters[3].Value = bulk[fromR, toR];
						cmd.ExecuteNonQuery();
					}
				}
			}
			transaction.Commit();
		}

		/// <summary>
		/// Unlike every other method here, this overload has no filter and writes all NR × NR
		/// cells. For example, NR = 4 always produces 16 rows, zeros included.
		/// </summary>
		public void BulkInsertDYADTRADEAGREEMENTINDEX(float[,] bulk, int TimeId, int NR) {

			using var transaction = this.conn.BeginTransaction();

			using var cmd = this.conn.CreateCommand();
			cmd.CommandText = @"INSERT INTO [DYADTRADEAGREEMENTINDEX] (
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
			cmd.AddParameter("Year", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Actor", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Partner", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Val", Microsoft.Data.Sqlite.SqliteType.Real);
			cmd.Prepare();

			for (int fromR = 1; fromR <= NR; fromR++) {
				for (int toR = 1; toR <= NR; toR++) {
					// Every cell becomes one row, including the diagonal where fromR equals toR.
					cmd.Parameters[0].Value = TimeId;
					cmd.Parameters[1].Value = fromR;
					cmd.Parameters[2].Value = toR;
					cmd.Parameters[3].Value = bulk[fromR, toR];
					cmd.ExecuteNonQuery();
				}
			}
			transaction.Commit();
		}

		/// <summary>
		/// Inserts slice 6 of the third dimension into DYADTRADECOMPLEMENTICT, keeping positive
		/// values only. The third dimension needs at least seven elements.
		/// </summary>
		public void BulkInsertDYADTRADECOMPLEMENTICT(float[,,] bulk, int TimeId, int NR) {

			using var transaction = this.conn.BeginTransaction();

			using var cmd = this.conn.CreateCommand();
			cmd.CommandText = @"INSERT INTO [DYADTRADECOMPLEMENTICT] (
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
			cmd.AddParameter("Year", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Actor", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Partner", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Val", Microsoft.Data.Sqlite.SqliteType.Real);
			cmd.Prepare();

			for (int fromR = 1; fromR <= NR; fromR++) {
				for (int toR = 1; toR <= NR; toR++) {
					// Cells that are zero, below zero or NaN in slice 6 produce no row.
					if (bulk[fromR, toR, 6] > 0) {
						//insert only >0 values
						cmd.Parameters[0].Value = TimeId;
						cmd.Parameters[1].Value = fromR;
						cmd.Parameters[2].Value = toR;
						cmd.Parameters[3].Value = bulk[fromR, toR, 6];
						cmd.ExecuteNonQuery();
					}
				}
			}
			transaction.Commit();
		}

		/// <summary>
		/// Two-dimensional counterpart for DYADTRADECOMPLEMENTICT that inserts every non-null cell
		/// as it is.
		/// </summary>
		public void BulkInsertDYADTRADECOMPLEMENTICT(float?[,] bulk, int TimeId, int NR) {

			using var transaction = this.conn.BeginTransaction();

			using var cmd = this.conn.CreateCommand();
			cmd.CommandText = @"INSERT INTO [DYADTRADECOMPLEMENTICT] (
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
			cmd.AddParameter("Year", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Actor", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Partner", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Val", Microsoft.Data.Sqlite.SqliteType.Real);
			cmd.Prepare();

			for (int fromR = 1; fromR <= NR; fromR++) {
				for (int toR = 1; toR <= NR; toR++) {
					if (!(bulk[fromR, toR] is null)) {
						cmd.Parameters[0].Value = TimeId;
						cmd.Parameters[1].Value = fromR;
						cmd.Parameters[2].Value = toR;
						cmd.Parameters[3].Value = bulk[fromR, toR];
						cmd.ExecuteNonQuery();
					}
				}
			}
			transaction.Commit();
		}

		/// <summary>
		/// Inserts slice 1 of the third dimension into XDYADMIL, positive values only, with fromR
		/// as Actor and toR as Partner.
		/// </summary>
		public void BulkInsertXDYADMIL(float[,,] bulk, int TimeId, int NR) {
			using var transaction = this.conn.BeginTransaction();

			using var cmd = this.conn.CreateCommand();
			cmd.CommandText = @"INSERT INTO [XDYADMIL] (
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
			cmd.AddParameter("Year", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Actor", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Partner", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Val", Microsoft.Data.Sqlite.SqliteType.Real);
			cmd.Prepare();

			for(int fromR = 1; fromR <= NR; fromR++) {
				for(int toR = 1; toR <= NR; toR++) {
					// Only third index 1 is consulted; this method ignores the other slices of
					// bulk.
					if (bulk[fromR, toR, 1] > 0) {
						//insert only >0 values
						cmd.Parameters[0].Value = TimeId;
						cmd.Parameters[1].Value = fromR;
						cmd.Parameters[2].Value = toR;
						cmd.Parameters[3].Value = bulk[fromR, toR, 1];
						cmd.ExecuteNonQuery();
					}
				}
			}
			transaction.Commit();
		}

		/// <summary>
		/// Nullable two-dimensional counterpart for XDYADMIL. It uses the same orientation as the
		/// float[,,] overload, with the first index as Actor.
		/// </summary>
		public void BulkInsertXDYADMIL(float?[,] bulk, int TimeId, int NR) {
			using var transaction = this.conn.BeginTransaction();

			using var cmd = this.conn.CreateCommand();
			cmd.CommandText = @"INSERT INTO [XDYADMIL] (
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
			cmd.AddParameter("Year", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Actor", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Partner", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Val", Microsoft.Data.Sqlite.SqliteType.Real);
			cmd.Prepare();

			for (int fromR = 1; fromR <= NR; fromR++) {
				for (int toR = 1; toR <= NR; toR++) {
					if (!(bulk[fromR, toR] is null)) {
						cmd.Parameters[0].Value = TimeId;
						cmd.Parameters[1].Value = fromR;
						cmd.Parameters[2].Value = toR;
						cmd.Parameters[3].Value = bulk[fromR, toR];
						cmd.ExecuteNonQuery();
					}
				}
			}
			transaction.Commit();
		}

		/// <summary>
		/// Reads the same slice 1 as BulkInsertXDYADMIL but writes into MDYADMIL with the pair
		/// reversed. Called on the same bulk, the two methods store each positive cell in both
		/// tables with Actor and Partner exchanged. Example: bulk[3,7,1] = 2.5 becomes the row
		/// (TimeId, Actor 7, Partner 3, 2.5).
		/// </summary>
		public void BulkInsertMDYADMIL(float[,,] bulk, int TimeId, int NR) {
			using var transaction = this.conn.BeginTransaction();

			using var cmd = this.conn.CreateCommand();
			cmd.CommandText = @"INSERT INTO [MDYADMIL] (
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
			cmd.AddParameter("Year", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Actor", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Partner", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Val", Microsoft.Data.Sqlite.SqliteType.Real);
			cmd.Prepare();

			for (int fromR = 1; fromR <= NR; fromR++) {
				for (int toR = 1; toR <= NR; toR++) {
					if (bulk[fromR, toR, 1] > 0) {
						//insert only >0 values
						cmd.Parameters[0].Value = TimeId;
						// This is the swap: toR goes to Actor and fromR to Partner, the reverse of
						// the X-prefixed methods.
						cmd.Parameters[1].Value = toR;
						cmd.Parameters[2].Value = fromR;
						cmd.Parameters[3].Value = bulk[fromR, toR, 1];
						cmd.ExecuteNonQuery();
					}
				}
			}
			transaction.Commit();
		}

		/// <summary>
		/// Nullable two-dimensional counterpart for MDYADMIL. It also writes toR as Actor and fromR
		/// as Partner, so the grid is read as [Partner, Actor].
		/// </summary>
		public void BulkInsertMDYADMIL(float?[,] bulk, int TimeId, int NR) {
			using var transaction = this.conn.BeginTransaction();

			using var cmd = this.conn.CreateCommand();
			cmd.CommandText = @"INSERT INTO [MDYADMIL] (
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
			cmd.AddParameter("Year", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Actor", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Partner", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Val", Microsoft.Data.Sqlite.SqliteType.Real);
			cmd.Prepare();

			for (int fromR = 1; fromR <= NR; fromR++) {
				for (int toR = 1; toR <= NR; toR++) {
					if (!(bulk[fromR, toR] is null)) {
						cmd.Parameters[0].Value = TimeId;
						// Swapped like the float[,,] overload: Actor comes from the second index.
						cmd.Parameters[1].Value = toR;
						cmd.Parameters[2].Value = fromR;
						cmd.Parameters[3].Value = bulk[fromR, toR];
						cmd.ExecuteNonQuery();
					}
				}
			}
			transaction.Commit();
		}

		/// <summary>
		/// Inserts slice 2 of the third dimension into XDYADFDI, positive values only, with the
		/// first index as Actor.
		/// </summary>
		public void BulkInsertXDYADFDI(float[,,] bulk, int TimeId, int NR) {
			using var transaction = this.conn.BeginTransaction();

			using var cmd = this.conn.CreateCommand();
			cmd.CommandText = @"INSERT INTO [XDYADFDI] (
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
			cmd.AddParameter("Year", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Actor", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Partner", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Val", Microsoft.Data.Sqlite.SqliteType.Real);
			cmd.Prepare();

			for (int fromR = 1; fromR <= NR; fromR++) {
				for (int toR = 1; toR <= NR; toR++) {
					// Zero, negative and NaN values in slice 2 are dropped.
					if (bulk[fromR, toR, 2] > 0) {
						//insert only >0 values
						cmd.Parameters[0].Value = TimeId;
						cmd.Parameters[1].Value = fromR;
						cmd.Parameters[2].Value = toR;
						cmd.Parameters[3].Value = bulk[fromR, toR, 2];
						cmd.ExecuteNonQuery();
					}
				}
			}
			transaction.Commit();
		}

		/// <summary>
		/// Nullable two-dimensional counterpart for XDYADFDI. It is unswapped and keeps every
		/// non-null cell, including zero and negative ones.
		/// </summary>
		public void BulkInsertXDYADFDI(float?[,] bulk, int TimeId, int NR) {
			using var transaction = this.conn.BeginTransaction();

			using var cmd = this.conn.CreateCommand();
			cmd.CommandText = @"INSERT INTO [XDYADFDI] (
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
			cmd.AddParameter("Year", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Actor", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Partner", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Val", Microsoft.Data.Sqlite.SqliteType.Real);
			cmd.Prepare();

			for (int fromR = 1; fromR <= NR; fromR++) {
				for (int toR = 1; toR <= NR; toR++) {
					if (!(bulk[fromR, toR] is null)) {
						cmd.Parameters[0].Value = TimeId;
						cmd.Parameters[1].Value = fromR;
						cmd.Parameters[2].Value = toR;
						cmd.Parameters[3].Value = bulk[fromR, toR];
						cmd.ExecuteNonQuery();
					}
				}
			}
			transaction.Commit();
		}

		/// <summary>
		/// Reads slice 2 like BulkInsertXDYADFDI but writes into MDYADFDI with Actor and Partner
		/// reversed. Example: bulk[1,4,2] = 0.8 becomes (TimeId, Actor 4, Partner 1, 0.8).
		/// </summary>
		public void BulkInsertMDYADFDI(float[,,] bulk, int TimeId, int NR) {
			using var transaction = this.conn.BeginTransaction();

			using var cmd = this.conn.CreateCommand();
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
			cmd.AddParameter("Year", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Actor", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Partner", Microsoft.Data.Sqlite.SqliteType.Integer);
			cmd.AddParameter("Val", Microsoft.Data.Sqlite.SqliteType.Real);
			cmd.Prepare();

			for (int fromR = 1; fromR <= NR; fromR++) {
				for (int toR = 1; toR <= NR; toR++) {
					if (bulk[fromR, toR, 2] > 0) {
						//insert only >0 values
						cmd.Parameters[0].Value = TimeId;
						// Uses the second index as Actor and the first as Partner, matching the
						// other M-prefixed methods.
						cmd.Parameters[1].Value = toR;
						cmd.Parameters[2].Value = fromR;
						cmd.Parameters[3].Value = bulk[fromR, toR, 2];
						cmd.ExecuteNonQuery();
					}
				}
			}
			// As in the other methods, an exception before this line leaves the transaction
			// uncommitted, and disposing it rolls back this call's rows.
			transaction.Commit();
		}
	}
}
