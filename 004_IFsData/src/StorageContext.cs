using NLog;
using Microsoft.EntityFrameworkCore;
using Microsoft.Data.Sqlite;
using System.ComponentModel.DataAnnotations.Schema;

namespace IFs.Data
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.IO;
    using System.Linq;

    /// <summary>
    /// Provide access to an SQLite database containing the context for an IFs Execution Stage.
    /// </summary>
    class StorageContext : DbContext, IStorage, IContext
    {
        /// <summary>
        /// Initialize a new instance of StorageContext.
        /// </summary>
        public StorageContext() => _sWorkingFileName = null;

        /// <summary>
        /// Constructor used by external DI systems like ASP.NET
        /// Allows for explicit configuring of DbContextOptions
        /// This could include connection strings, active services, logging systems, etc
        /// </summary>
        /// <param name="options">The options for this DbContext.</param>
        public StorageContext(DbContextOptions<StorageContext> options) : base(options) {
        }

        /// <summary>
        /// Initialize a new instance of StorageContext using the provided 
        /// working file name.
        /// </summary>
        /// <param name="WorkingFileName">The file name that replaces the default database file name.</param>
        public StorageContext(string WorkingFileName)
        {
            this._sWorkingFileName = WorkingFileName;
        }
        
        /// <summary>
        /// Do whatever is necessary to enable read-only access to storage contents.
        /// </summary>
        /// <remarks>
        /// This should be called prior to starting any series of intense queries, in order 
        /// to improve performance.
        /// </remarks>
        /// <returns>The storage in the same stage, but configure for read-only access.</returns>
        internal IStorage Enter()
        {
            // Start recording writes to the write-ahead log without automatic checkpoints.
            var conn = Database.GetDbConnection();
            if (conn.State == ConnectionState.Closed)
                conn.Open();
            using (var cmd = conn.CreateCommand())
            {
                // WAL with automatic checkpoints disabled lets reads proceed without folding the
                // log back into the main file; the log keeps growing until Flush runs a truncating
                // checkpoint.
                cmd.CommandText = "PRAGMA journal_mode = WAL; PRAGMA wal_autocheckpoint = 0;";
                cmd.ExecuteNonQuery();
            }

            // Turn off changetracking.
            this.ChangeTracker.AutoDetectChangesEnabled = false;
            // With no automatic transaction, each SaveChanges call runs without its own wrapping
            // transaction until something sets this back; Exit only restores change detection.
            this.Database.AutoTransactionBehavior = AutoTransactionBehavior.Never;
            return this;
        }

        /// <summary>
        /// Do whatever is necessary to re-enable read/write access to the storage contents.
        /// </summary>
        /// <remarks>
        /// This should be called when you've completed a set of intense reads. 
        /// Calling Exit re-enables automatic change detection.
        /// </remarks>
        internal void Exit()
        {
            // Exit does not restore the journal mode or autocheckpoint setting, so WAL with no
            // automatic checkpoint stays in force on this connection until Flush.
            this.ChangeTracker.AutoDetectChangesEnabled = true;
        }

        /// <summary>
        /// Do whatever is necessary to ensure that all pending changes are committed to durable
        /// storage.
        /// </summary>
        /// <remarks>
        /// Calling Flush will cause any pending changes to be serialized, but it will not leave the storage 
        /// object in a read-only state.
        /// </remarks>
        public void Flush()
        {
            // Changes are saved first so they land in the write-ahead log before the checkpoint
            // copies the log into the database file and truncates it to zero length.
            SaveChanges(acceptAllChangesOnSuccess: true);
            var conn = Database.GetDbConnection();
            if (conn.State == ConnectionState.Closed)
                conn.Open();
            using (var cmd = conn.CreateCommand())
            {
                // TRUNCATE both checkpoints and empties the log file, which matters here because
                // Enter turned off automatic checkpoints and nothing else shrinks the log.
                cmd.CommandText = "PRAGMA wal_checkpoint(TRUNCATE);";
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// The year associated with the first bucket of the time dimension, or 0 if time is 
        /// not defined.
        /// </summary>
        public short FirstYear
        {
            // Dimension 0 is treated as the time dimension and its bucket Seq values as years. Min
            // over an empty set throws rather than returning 0, so this needs the time dimension
            // to have at least one bucket.
            get { return DimensionBucket.Where(db => db.DimensionId == DataExtensions.DIM_TIME).Min(db => db.Seq); }
        }

        /// <summary>
        /// The year associated with the last bucket of the time dimension, or 0 if time is 
        /// not defined.
        /// </summary>
        public short LastYear
        {
            // Same rule as FirstYear: Max throws on an empty time dimension.
            get { return DimensionBucket.Where(db => db.DimensionId == DataExtensions.DIM_TIME).Max(db => db.Seq); }
        }

        /// <summary>
        /// The stage of execution contained by this storage object.
        /// </summary>
        public ExecutionStage Stage
        {
            get { return ExecutionStage.None; }
        }
        
        /// <summary>
        /// These values are fixed for this storage and do not come from the database.
        /// </summary>
        public string ActiveBase => "";
        public bool HistoricMode => false;
        public string DataFileDir => "";
        
        public short BaseYear => 0;
        public short ConstantDollarsYear => 2011;
        public short FirstYearHistory => 0;
        public short NGender => 3;
        public short NPriGr => 8;

        /// <summary>
        /// A new set is built from the table on every access, so adding to it does not add a
        /// variable.
        /// </summary>
        public ICollection<string> VariableNames => new HashSet<string>(
            VariableData.Select(v => v.Name));

        public IEnumerable<IVariable> Variables => VariableData.Include(v => v.Dimensions);

        public IVariable GetVariable(string name)
        {
            // Find returns null for an unknown name, and Entry(null) throws, so callers must pass
            // an existing variable name.
            var v = VariableData.Find(name);
            // Dimensions are loaded explicitly because lazy loading is not configured in this
            // context.
            Entry(v).Collection(v => v.Dimensions).Load();
            return v;
        }

        public IEnumerable<IDimension> Dimensions => DimensionData.Include(d => d.Buckets);

        public ICollection<int> DimensionIds => new HashSet<int>(
            DimensionData.Select(d => d.Id));

        public IDimension GetDimension(int index)
        {
            // As with GetVariable, an unknown id makes Find return null and the load step throw.
            var d = DimensionData.Find(index);
            Entry(d).Collection(d => d.Buckets).Load();
            return d;
        }

        /// <summary>
        /// Ordering by name and then by input keeps regressions with one name together.
        /// </summary>
        public IEnumerable<IRegression> Regressions => RegressionData
            .OrderBy(r => r.Name)
            .ThenBy(r => r.InputName);

        public ICollection<string> RegressionNames => new HashSet<string>(RegressionData
            .Select(r => r.Name)
            .Distinct());

        public IEnumerable<IRegression> GetRegression(string name)
        {
            return RegressionData
                .Where(r => r.Name == name)
                .OrderBy(r => r.InputName);
        }

        public IEnumerable<IRegressionCoefficients> GetRegressionCoefficients(string name)
        {
            return RegressionCoefficients
                .Where(r => r.RegressionName == name);
        }

        public IEnumerable<IPoint<double>> GetRegressionPoints(string name)
        {
            return RegressionPoints
                .Where(r => r.RegressionName == name);
        }

        internal void PutVariable(IVariable source)
        {
            VariableData.Add(new VariableRun
            {
                Name = source.Name,
                DisplayName = source.DisplayName,
                Type = source.Type,
                Min = source.Min,
                Max = source.Max,
                Aggregation = source.Aggregation,
                CommonTarget = source.CommonTarget,
                Currency = source.Currency
            });
            // Each variable gets an empty blob row up front so later data writes can update it by
            // key.
            VariableBlob.Add(new VariableBlob
            {
                VariableName = source.Name,
                Data = null
            });
            // Dimension positions start at 1, not 0, because ++i runs before the value is stored;
            // a variable with dimensions {0, 5} yields rows (Seq 1, Dim 0) and (Seq 2, Dim 5), and
            // IVariable.Dimensions reads them back in that order.
            short i = 0; // MUST be a short, cause that's the type of the composite PK.
            foreach (var d in source.Dimensions)
                VariableDimension.Add(new VariableDimension
                {
                    VariableName = source.Name,
                    Seq = ++i,
                    DimensionId = d
                });
        }

        internal void PutDimension(IDimension source)
        {
            DimensionData.Add(new DimensionRun
            {
                Id = source.Id,
                Name = source.Name
            });
            // Bucket keys become Seq, the second part of the (DimensionId, Seq) key, so duplicate
            // keys in one dimension cannot both be stored.
            foreach (var bucket in source.Buckets)
                DimensionBucket.Add(new DimensionBucket
                {
                    DimensionId = source.Id,
                    Seq = bucket.Key,
                    Name = bucket.Value
                });
        }

        internal void PutRegression(IRegression source)
        {
            // Seq numbers regressions sharing a Name by counting those already added in this
            // context, so the first "GDP" regression gets 1 and the third gets 3. Only tracked
            // local entries are counted, so rows already saved by an earlier context are not seen
            // and a later run starting again at 1 collides with the (Name, Seq) key.
            short seq = (short)(RegressionData.Local.Count(r => r.Name == source.Name) + 1);
            RegressionData.Add(new RegressionRun
            {
                Name = source.Name,
                Seq = seq,
                InputName = source.InputName,
                OutputName = source.OutputName,
                StdError = source.StdError
            });
            
            foreach (var coef in source.Coefficients)
            {
                RegressionCoefficients.Add(new RegressionCoefficient
                {
                    RegressionName = source.Name,
                    RegressionSeq = seq,
                    Name = coef.Key,
                    Value = coef.Value
                });
            }
            // Point Seq is 1-based per regression and forms the third part of the point key
            // together with RegressionName and RegressionSeq, so two points at the same X stay
            // distinct.
            short i = 0;
            foreach (var point in source.Points)
            {
                RegressionPoints.Add(new RegressionPoint
                {
                    RegressionName = source.Name,
                    RegressionSeq = seq,
                    Seq = ++i,
                    X = point.X,
                    Y = point.Y
                });
            }
        }

        public IQueryBuilder Query(string variableName)
        {
            return StorageQueryBuilder.Create(variableName, this);
        }

        public Stream GetVariableStream(string variableName)
        {
            var conn = Database.GetDbConnection();
            var sqlite = conn as SqliteConnection;
            // The cast yields null if the provider is not SQLite, and the State check would then
            // throw; this path assumes the SQLite provider.
            if (sqlite.State == ConnectionState.Closed)
                sqlite.Open();
            return VariableStream.ForRead(sqlite, variableName);
        }

        public void PutVariableStream(string variableName, Stream payload)
        {
            var conn = Database.GetDbConnection();
            var sqlite = conn as SqliteConnection;
            if (sqlite.State == ConnectionState.Closed)
                sqlite.Open();

            // A null and an empty payload are treated alike, both clearing the stored value.
            if (payload == null)
                VariableStream.Nullify(sqlite, variableName);
            else if (payload.Length == 0)
                VariableStream.Nullify(sqlite, variableName);
            else
                using (var vs = VariableStream.ForWrite(sqlite, variableName, payload.Length))
                    payload.CopyTo(vs);
        }

        public byte[] GetVariableData(string variableName)
        {
            var vb = VariableBlob.Find(variableName);
            return (vb == null) ? null : vb.Data;
        }

        public void PutVariableData(string variableName, byte[] payload)
        {
            // An empty array is stored as null, matching PutVariableStream, so readers never see a
            // zero-length blob.
            if (payload != null && payload.Length == 0)
                payload = null;
                
            var vb = VariableBlob.Find(variableName);
            // A missing row is created here, so data can be stored for a name with no blob row
            // yet.
            if (vb == null)
            {
                vb = new VariableBlob
                {
                    VariableName = variableName,
                    Data = payload
                };
                VariableBlob.Add(vb);
            }
            else
            {
                vb.Data = payload;
                VariableBlob.Update(vb);
            }
        }

        public IEnumerable<KeyValuePair<string, byte[]>> GetAllVariableData()
        {
            // Rows are streamed lazily; the query runs when enumeration begins and holds the
            // connection until it ends.
            foreach (VariableBlob vb in VariableBlob)
            {
                yield return new KeyValuePair<string, byte[]>(vb.VariableName, vb.Data);
            }
        }

        /// <summary>
        /// Perform some set-up operation to initialize this DbContext instance.
        /// </summary>
        /// <param name="optionsBuilder"></param>
        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            try
            {
                if (!optionsBuilder.IsConfigured)
                {
                    var conn = AppConfig.ConnectionStrings["Storage"].ConnectionString;
                    // Only the default file name in the connection string is replaced; a
                    // connection string without that name keeps its own file.
                    if (this._sWorkingFileName != null && this._sWorkingFileName != "")
                    {
                        conn = conn.Replace("Working.run.db", this._sWorkingFileName);
                    }
                    // When the working directory contains one of these markers, the database path
                    // is taken relative to the parent directory; otherwise it is made absolute
                    // under the current directory.
                    if (System.Environment.CurrentDirectory.Contains("Code.Ifs-Translation") 
                        || System.Environment.CurrentDirectory.Contains("net471") 
                        || System.Environment.CurrentDirectory.Contains("net8"))
                    {
                        conn = conn.Replace("Source=", "Source=../");
                    }
                    else
                    {
                        conn = conn.Replace("Source=", "Source=" + Environment.CurrentDirectory.ToString() + "/");
                    }

                    optionsBuilder.UseSqlite(conn);
                    // Sensitive data logging puts parameter values into EF Core logs and
                    // exceptions.
                    optionsBuilder.EnableSensitiveDataLogging();
                }
            }
            catch (Exception e)
            {
                _logger.Error(e, "Error during OnConfiguring of StorageContext");
                // Rethrowing keeps the original stack after logging, so configuration failures
                // still stop context creation.
                throw;
            }
        }

        /// <summary>
        /// Perform some set-up operations upon creation of the model used by this
        /// DbContext instance.
        /// </summary>
        /// <param name="modelBuilder">An object you can use to configure table details.</param>
        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            try
            {
                // No Include necessary for ManyToOne because that's the side where the
                // foreign key is stored, hence from the DB we see all of that data.

                /* define 1:Variables mapping */
                modelBuilder.Entity<VariableRun>().HasIndex(v=>v.Name);
                modelBuilder.Entity<VariableRun>().HasIndex(v => v.Type);
                modelBuilder.Entity<VariableRun>()
                .HasMany(v => v.Dimensions)
                .WithOne(d => d.Variable);

                /* populate generated stuff in the blob */
                modelBuilder.Entity<VariableBlob>().HasKey(b=>b.VariableName);
                modelBuilder.Entity<VariableBlob>()
                    .HasOne(b => b.Variable)
                    .WithOne(v => v.Blob)
                    .HasForeignKey("VariableBlob");

                /* make variable dimensions unique (automatic PK was not there implicitly) */                
                modelBuilder.Entity<VariableDimension>().HasKey(vd=>new { vd.Seq, vd.VariableName });

                /* define 1:Dimension mapping */
                modelBuilder.Entity<DimensionRun>().HasIndex(d=>d.Id);
                modelBuilder.Entity<DimensionRun>()
                    .HasMany(d => d.Variables);

                modelBuilder.Entity<DimensionRun>()
                    .HasMany(d => d.Buckets)
                    .WithOne(b => b.Dimension)
                    .HasForeignKey("DimensionId");
                // A bucket is identified by dimension and position together, matching how
                // PutDimension fills them.
                modelBuilder.Entity<DimensionBucket>().HasKey(x => new { x.DimensionId, x.Seq });
                modelBuilder.Entity<DimensionBucket>().HasIndex(x => new { x.Name });

                /* populate generated stuff in the regressions */
                modelBuilder.Entity<RegressionRun>().HasKey(r => new { r.Name, r.Seq });
                modelBuilder.Entity<RegressionRun>().HasIndex(r => new { r.Name });

                // Coefficient names only need to be unique within one regression (RegressionName,
                // RegressionSeq).
                modelBuilder.Entity<RegressionCoefficient>().HasKey(rc => new { rc.Name, rc.RegressionName, rc.RegressionSeq });
                modelBuilder.Entity<RegressionPoint>().HasKey(rp => new { rp.RegressionName, rp.RegressionSeq, rp.Seq });
            
                base.OnModelCreating(modelBuilder);
            }
            catch (Exception e)
            {
                _logger.Error(e, "Error during OnModelCreating of StorageContext");
                throw;
            }
        }

        /// <summary>
        /// Clean up the context prior to destruction.
        /// </summary>
        public override void Dispose()
        {
            // Undo any changes from "Enter()"
            Exit();
            base.Dispose();
        }

        public void LoadAllDataframes(IEnumerable<IDataframe> all)
        {
            var conn = Database.GetDbConnection();
            var sqlite = conn as SqliteConnection;
            if (sqlite.State == ConnectionState.Closed)
                sqlite.Open();

            using (var cmd = sqlite.CreateCommand())
            {
                cmd.CommandText =
                    @"SELECT * 
                    FROM ifs_var_blob AS vb";

                using (var reader = cmd.ExecuteReader())
                {
                    // The reader is not advanced with Read before this column is fetched.
                    var blob = reader.GetFieldValue<SQLitePCL.sqlite3_blob>(1);
                }
            }
        }

        // Tables (virtual makes DBContext defer creation)
        protected virtual DbSet<VariableRun> VariableData { get; set; }
        protected virtual DbSet<VariableBlob> VariableBlob { get; set; }
        protected virtual DbSet<DimensionRun> DimensionData { get; set; }
        protected virtual DbSet<DimensionBucket> DimensionBucket { get; set; }
        protected virtual DbSet<VariableDimension> VariableDimension { get; set; }
        protected virtual DbSet<RegressionRun> RegressionData { get; set; }
        protected virtual DbSet<RegressionCoefficient> RegressionCoefficients { get; set; }
        protected virtual DbSet<RegressionPoint> RegressionPoints { get; set; }

        private static Logger _logger = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Keep track of the filename path.
        /// </summary>
        private string _sWorkingFileName;
    }

    /// <summary>
    /// The structure that represents a variable, in which what can be a composite value has a foreign key.
    /// </summary>
    [Table("ifs_var")]
    class VariableRun : IVariable
    {
        public VariableRun() { }

        /// <summary>
        /// Gets or sets the unique key that identifies this variable.
        /// </summary>
        [System.ComponentModel.DataAnnotations.Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the display name.
        /// </summary>
        public string DisplayName { get; set; }

        /// <summary>
        /// Gets or sets the VarType.
        /// </summary>
        [System.ComponentModel.DataAnnotations.Required]
        public int Type { get; set; }

        /// <summary>
        /// Gets or sets the min or null.
        /// </summary>
        public double? Min { get; set; }

        /// <summary>
        /// Gets or sets the max or null.
        /// </summary>
        public double? Max { get; set; }

        /// <summary>
        /// Gets or sets the common target flag or null.
        /// </summary>
        public bool? CommonTarget { get; set; }

        /// <summary>
        /// Gets or sets the currency flag or null.
        /// </summary>
        public string Currency { get; set; }

        /// <summary>
        /// Gets or sets the aggregation statement or null.
        /// </summary>
        public string Aggregation { get; set; }

        /// <summary>
        /// Gets or sets the collection of dimensions indexing this variable.
        /// </summary>
        public virtual ISet<VariableDimension> Dimensions { get; set; }

        /// <summary>
        /// NotMapped because the conversion of the collection to a List is not Convertible into SQL.
        /// </summary>
        [NotMapped]
        IReadOnlyList<int> IVariable.Dimensions => Dimensions.OrderBy(vd => vd.Seq).Select(d => d.DimensionId).ToList();

        public virtual VariableBlob Blob { get; set; }
    }

    /// <summary>
    /// The structure that connects a variable to its binary data in the blob table.
    /// </summary>
    [Table("ifs_var_blob")]
    class VariableBlob
    {
        public VariableBlob() { }

        /// <summary>
        /// The blob key is the variable name, giving at most one blob row per variable.
        /// </summary>
        [System.ComponentModel.DataAnnotations.Key]
        [ForeignKey("VariableRun")]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        public string VariableName { get; set; }

        public byte[] Data { get; set; }

        public virtual VariableRun Variable { get; set; }
    }

    /// <summary>
    /// The structure that represents a dimension, in which what can be multiple values has a foreign key.
    /// </summary>
    [Table("ifs_dim")]
    class DimensionRun : IDimension
    {
        public DimensionRun() { }

        /// <summary>
        /// Gets or sets the unique index associated with this dimension.
        /// </summary>
        [System.ComponentModel.DataAnnotations.Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        public int Id { get; set; }

        /// <summary>
        /// Gets or sets the name associated with this dimension.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the collection of variables indexed by this dimension.
        /// </summary>
        public virtual ISet<VariableDimension> Variables { get; set; }

        /// <summary>
        /// Gets or sets the set of buckets in this dimension.
        /// </summary>
        public virtual ISet<DimensionBucket> Buckets { get; set; }

        /// <summary>
        /// NotMappped because the Dimension is not "convertible" to an SQL expression.
        /// </summary>
        [NotMapped]
        IReadOnlyDictionary<short, string> IDimension.Buckets => Buckets.ToDictionary(b => b.Seq, b => b.Name);
    }

    /// <summary>
    /// The structure that represents a regression.
    /// </summary>
    [Table("ifs_reg")]
    class RegressionRun : IRegression
    {
        public RegressionRun() { }

        /// <summary>
        /// Gets or sets the first part of this object's primary key.
        /// </summary>
        [Column(Order = 0)]
        [System.ComponentModel.DataAnnotations.Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the second part of this object's primary key.
        /// </summary>
        [Column(Order = 1)]
        [System.ComponentModel.DataAnnotations.Key]
        [DatabaseGenerated(DatabaseGeneratedOption.None)]
        public short Seq { get; set; }

        [Column("InputName")]
        public string InputName { get; set; }

        [Column("OutputName")]
        public string OutputName { get; set; }

        [Column("StdError")]
        public double? StdError { get; set; }

        /// <summary>
        /// Gets or sets the set of coefficients associated with this regression.
        /// </summary>
        [ForeignKey("RegressionName,RegressionSeq")]
        public virtual ISet<RegressionCoefficient> Coefficients { get; set; }

        /// <summary>
        /// Gets or sets the set of points used to draw this regression line.
        /// </summary>
        [ForeignKey("RegressionName,RegressionSeq")]
        public virtual ISet<RegressionPoint> Points { get; set; }

        /// <summary>
        /// NotMapped because the conversion of the collection to a List is not Convertible into SQL.
        /// </summary>
        [NotMapped]
        IReadOnlyDictionary<string, double> IRegression.Coefficients => Coefficients.ToDictionary(c => c.Name, c => c.Value);

        /// <summary>
        /// NotMapped because the conversion of the collection to a List is not Convertible into SQL.
        /// </summary>
        [NotMapped]
        IReadOnlyCollection<IPoint<double>> IRegression.Points => new HashSet<IPoint<double>>(Points
            .Select(p => (IPoint<double>)p));
    }
}
