using Microsoft.EntityFrameworkCore;

namespace IFs.Data
{
    /// <summary>
    /// 
    /// Service that provides storage for the upcoming rebuilding process.
    /// 
    /// The service is implemented using SQLite and can have multiple usages:
    /// 
    /// a) Prepopulate a repository for the upcoming rebuilding.
    ///    Yet, the storage assumes static dataset.
    /// b) Retain the rebuilt dataset over the iterations for rebuilding refinement.
    /// c) Preserve the rebuilt dataset until the consumption via repository.
    /// d) Cache the rebuilt dataset for frequent access by repositories.
    /// 
    /// </summary>
    public class StorageService : IStorageService, System.IDisposable
    {
        /// <summary>
        /// 
        /// Context service from which the storage is prepopulated.
        /// 
        /// </summary>
        protected readonly IContextService ContextSvc;

        /// <summary>
        /// 
        /// Internal flag that shows whether database is migrated.
        /// 
        /// </summary>
        private bool migrated;
        /// <summary>
        /// An empty string selects the default StorageContext constructor in Open.
        /// </summary>
        private string _sWorkingFileName;
        
        /// <summary>
        /// 
        /// Instance constructor with default database
        /// 
        /// </summary>
        /// <param name="contextSvc"></param>
        public StorageService(IContextService contextSvc = null)
        {
            System.Diagnostics.Debug.WriteLine("initializing storage");
            this.ContextSvc = contextSvc;
            this.migrated = false;
            System.Diagnostics.Debug.WriteLine("initialized storage");
        }

        /// <summary>
        /// 
        /// Instance constructor with database file path
        /// 
        /// </summary>
        /// <param name="contextSvc"></param>
        /// <param name="sWorkingFileName"></param>
        public StorageService(IContextService contextSvc = null, string sWorkingFileName = "")
        {
            System.Diagnostics.Debug.WriteLine("initializing storage");
            this.ContextSvc = contextSvc;
            this.migrated = false;
            _sWorkingFileName = sWorkingFileName;
            System.Diagnostics.Debug.WriteLine("initialized storage");
        }

        /// <summary>
        /// 
        /// Open the stored rebuilt dataset for consumption via repository.
        /// 
        /// </summary>
        /// <param name="truncate">
        /// 
        /// Rebuild the stored dataset with contents given from the source context
        /// 
        /// </param>
        /// <param name="source">
        /// 
        /// Context from which content is replicated into the storage.
        /// Managed by the caller, specified only when truncate is true.
        /// If truncate is true and soruce is not presented,
        /// the storage would be prepopulated with the context
        /// given with the dependent service.
        /// 
        /// </param>
        /// <returns>
        /// 
        /// Facade to the storage, to be used with repositories.
        /// 
        /// </returns>
        public IStorage Open(bool truncate, IContext source = null)
        {
            StorageContext db;
            // Only the exact empty string picks the default database. A null path goes to the path
            // constructor.
            if(_sWorkingFileName == "")
            {
                db = new StorageContext();
            } 
            else
            {
                db = new StorageContext(_sWorkingFileName);
            }
            if (truncate)
            {
                // When both a source and the service are present, the explicit source wins. The
                // caller keeps ownership of the source and it is not disposed here.
                if (source != null)
                    // Truncate the source data into an empty storage.
                    Truncate(db, source);
                else if (this.ContextSvc != null)
                {
                    System.Diagnostics.Debug.WriteLine("source is not specified: initialize with a temporary context.");
                    // This temporary context is owned here and disposed once the copy finishes, so
                    // the storage keeps no reference to it.
                    using(var tempCtx = this.ContextSvc.ForRebuild(ContextMode.Future))
                        // Storage is prepopulated with active context provided with dependent service.
                        Truncate(db, tempCtx);
                }
                else throw new System.NotSupportedException(
                    "No context present for initializing the storage."
                );
                // After a truncate the schema is already current, so later opens skip the
                // migration bookkeeping.
                migrated = true;
            }
            else if (!this.migrated)
            {
                Migrate(db);
                migrated = true; // the database schema is brought up to date
            }
            // The StorageContext is not disposed here. Its lifetime passes to whatever Enter
            // returns.
            return db.Enter();
        }

        /// <summary>
        /// 
        /// Rebuild a fully-written database upto context configurations.
        /// 
        /// </summary>
        /// 
        /// <param name="db">Database raw context to be prepopulated</param>
        /// <param name="source">Source context</param>
        private void Truncate(StorageContext db, IContext source)
        {
            System.Diagnostics.Debug.WriteLine("constructing database");

            // cleanup
            db.Database.EnsureDeleted();
            // Migrate, not EnsureCreated, so that the migration history is recorded for later
            // Migrate calls on the same file.
            Migrate(db);
            // Change detection is turned off to speed up bulk inserts. The Put methods must
            // therefore add entities explicitly, or SaveChanges will miss them.
            db.ChangeTracker.AutoDetectChangesEnabled = false;

            // prepopulation
            System.Diagnostics.Debug.Indent();

            // The order is dimensions, then variables, then regressions, so that later rows can
            // reference earlier ones. A failure before Commit rolls back the whole load.
            using (var tx = db.Database.BeginTransaction())
            {
                int seq = 0;
                foreach (IDimension d in source.Dimensions)
                {
                    db.PutDimension(d);
                    seq++;
                }
                System.Diagnostics.Debug.WriteLine("- dimensions: {0}", seq);

                seq = 0;
                foreach (IVariable vars in source.Variables)
                {
                    db.PutVariable(vars);
                    seq++;
                }
                System.Diagnostics.Debug.WriteLine("- variables: {0}", seq);

                seq = 0;
                foreach (IRegression reg in source.Regressions)
                {
                    db.PutRegression(reg);
                    seq++;
                }
                System.Diagnostics.Debug.WriteLine("- regressions: {0}", seq);

                // true accepts all changes after a successful save, which leaves the tracker clean
                // for the caller.
                db.SaveChanges(true);
                tx.Commit();
            }

            System.Diagnostics.Debug.Unindent();
            System.Diagnostics.Debug.WriteLine("constructed database");
        }

        /// <summary>
        /// 
        /// Migrate the database into the latest schema.
        /// 
        /// </summary>
        /// 
        /// <param name="db">Database raw context to be migrated</param>
        private void Migrate(StorageContext db)
        {
            // Assembly redirection must run before Migrate loads migration types.
            FunctionsAssemblyResolver
                .RedirectAssembly();
            System.Diagnostics.Debug.WriteLine("migrating database");
            db.Database.Migrate();
            System.Diagnostics.Debug.WriteLine("migrated database");
        }

        public void Dispose()
        {
            System.Diagnostics.Debug.WriteLine("disposing storage");
            System.Diagnostics.Debug.WriteLine("disposed storage");
        }

        public void DisableMigration()
        {
            // Marks the database as migrated so that a later non-truncating Open does no migration
            // bookkeeping.
            this.migrated = true;
        }
    }
}
