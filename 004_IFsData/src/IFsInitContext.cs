/*
 * Reads model run settings from an SQLite parameter database through Entity Framework Core and
 * exposes each one as a typed property. Most properties look up a row by its key string in the
 * IFsInit set, and a few use LoadFull instead. Each read converts the row's Value text to a short,
 * bool or string, and nothing is cached in the context, although Find returns an already tracked
 * row without another query. Some keys fall back to a fixed default when their row is absent,
 * while the rest throw. OnConfiguring opens the database named by the IFsInit connection string
 * unless options were passed in.
 */
namespace IFs.Data
{

    using System;

    using System.ComponentModel.DataAnnotations.Schema;

    using Microsoft.EntityFrameworkCore;

    using NLog;
    using NLog.Config;


    /// <summary>
    /// Created bare, the context builds its SQLite connection in OnConfiguring. Created with
    /// options, it uses those, because IsConfigured is then true and that step is skipped.
    /// </summary>
    internal class IFsInitContext : DbContext
    {
        /// <summary>
        /// The Context needs this parameterless constructor
        /// </summary>
        public IFsInitContext()
        {
        }

        public IFsInitContext(DbContextOptions<IFsInitContext> options)
            : base(options)
        {
        }



        public bool DevelopmentMode
        {
            get
            {
                // The text "1" gives true and "0" gives false without parsing. Any other text goes
                // to Convert.ToBoolean, so "True" or "false" in any case work, while text such as
                // "yes" or "2" throws FormatException. A missing row makes Find return null, and
                // reading Value then throws NullReferenceException.
                return (IFsInit.Find("DevelopmentMode$").Value == "1" || (IFsInit.Find("DevelopmentMode$").Value != "0" && Convert.ToBoolean(IFsInit.Find("DevelopmentMode$").Value)));
            }

        }
        public bool MultiThreading
        {
            get
            {
                // Uses the same parse rule as DevelopmentMode, but with the key "MultiThreading",
                // which has no trailing $.
                return (IFsInit.Find("MultiThreading").Value == "1" || (IFsInit.Find("MultiThreading").Value != "0" && Convert.ToBoolean(IFsInit.Find("MultiThreading").Value)));
            }

        }

        public short FirstYearForecast
        {
            get
            {
                // Convert.ToInt16 throws FormatException on non-numeric text and OverflowException
                // outside -32768 to 32767, and a null Value gives 0. Every short property below
                // that has no default converts its value the same way and also needs its row to
                // exist.
                return Convert.ToInt16(IFsInit.Find("FirstYearForecast%").Value);
            }

        }

        public short LastYearForecast
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("LastYearForecast%").Value);
            }

        }

        public short LastYearHistory
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("LastYearHistory%").Value);
            }

        }

        public short FirstYearHistory
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("FirstYearHistory%").Value);
            }
        }

        public short BaseYear
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("FirstYearForecast%").Value);
            }

        }

        public string MigrationRateTbl
        {
            get
            {
                // Falls back to a fixed table name only when the row is absent. A present row
                // whose Value is null returns null, not the default.
                return (IFsInit.Find("MigrationRateTbl") != null) ? IFsInit.Find("MigrationRateTbl").Value : "SeriesForecastNetMigrationRateMergedUNPDAbel";
            }
        }

        public string MigrantsTbl
        {
            get
            {
                return (IFsInit.Find("MigrantsTbl") != null) ? IFsInit.Find("MigrantsTbl").Value : "SeriesForecastNetMigrationMergedUNPDAbel";
            }
        }
        public short NCohorts
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("Ncohorts").Value);
            }

        }

        public short LastCohortFert
        {
            get
            {
                // When the row is absent the text "11" is converted, giving 11. When a row holds
                // "15", that is converted instead, giving 15.
                return Convert.ToInt16(IFsInit.Find("LastCohortFert") != null ? IFsInit.Find("LastCohortFert").Value : "11");
            }

        }

        public short LastYearMigration
        {
            get
            {
                // With no row, the default text "2100" converts to 2100.
                return Convert.ToInt16(IFsInit.Find("LastYearMigration") != null ? IFsInit.Find("LastYearMigration").Value : "2100");
            }
        }
        public string SupplementalDataFile
        {
            get
            {
                // Reads the LoadFull set rather than IFsInit and has no default, so the row must
                // exist there.
                return LoadFull.Find("SupplementalDataFile$").Value;
            }
        }

        public string SupplementalHistoricDataFile
        {
            get
            {
                return LoadFull.Find("SupplementalHistoricDataFile$").Value;
            }
        }

        public string DataFileSubDir
        {
            get
            {
                return IFsInit.Find("DataFileSubDir$").Value;
            }
        }

        public string ResFileSubDir
        {
            get
            {
                return IFsInit.Find("ResFileSubDir$").Value;
            }
        }

        public string ActiveBase
        {
            get
            {
                return IFsInit.Find("ActiveBase$").Value;
            }
        }

        public string ScenarioFileSubDir
        {
            get
            {
                return IFsInit.Find("ScenarioFileSubDir$").Value;
            }
        }

        public short NInfraIndexTradComp
        {
            get
            {
                // With no row, the default text "-3" converts to -3.
                return Convert.ToInt16(IFsInit.Find("NInfraIndexTradComp%") != null ? IFsInit.Find("NInfraIndexTradComp%").Value : "-3");
            }
        }
        public short NInfraIndexICTComp
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("NInfraIndexICTComp%").Value);
            }
        }

        public short NInfraIndTranComp
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("NInfraIndTranComp%").Value);
            }

        }

        public short NInfraIndElecComp
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("NInfraIndElecComp%").Value);
            }
        }

        public short NInfraIndWatSanComp
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("NInfraIndWatSanComp%").Value);
            }
        }

        public short NInfraIndexComp
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("NInfraIndexComp%").Value);
            }

        }

        public short NLocation
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("Nlocation").Value);
            }

        }

        public short NInfraType
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("NInfraType%").Value);
            }

        }

        public short NSec
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("NSec%").Value);
            }

        }

        public short NAges
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("Nages").Value);
            }

        }

        public short NGender
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("Ngender").Value);
            }

        }

        public short NPriGr
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("NPriGr").Value);
            }

        }

        public short NSkill
        {
            get
            {
                // With no row, the default text "0" converts to 0, so the property never throws
                // for a missing row.
                return Convert.ToInt16(IFsInit.Find("Nskill%") != null ? IFsInit.Find("Nskill%").Value : "0");
            }

        }

        public short NHHTypes
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("NHHTypes%").Value);
            }

        }

        public short NWBTar
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("NWBTar%").Value);
            }

        }

        public short NIOMatrices
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("NIOMatrices").Value);
            }

        }

        public short NGovExp
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("NGovExp%").Value);
            }

        }

        public short NET
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("NET%").Value);
            }

        }

        public short NEP
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("NEP%").Value);
            }

        }
        public short NER
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("NER%").Value);
            }

        }

        public short NumbCulReg
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("NumbCulReg").Value);
            }

        }
        public short WVSCohorts
        {
            get
            {
                return Convert.ToInt16(IFsInit.Find("WVSCohorts").Value);
            }

        }
        public short MaxReg
        {
            get
            {
                // Reads the LoadFull set, so this value comes from a different table than the
                // other counts.
                return Convert.ToInt16(LoadFull.Find("MaxReg").Value);
            }

        }
        public short ConstantDollarsYear
        {
            get
            {
                // The default 2011 is converted through the int overload so that both branches
                // yield a short.
                return (IFsInit.Find("ConstantDollarsYear") != null ? Convert.ToInt16(IFsInit.Find("ConstantDollarsYear").Value) : Convert.ToInt16(2011));
            }
        }
        /// <summary>
        /// Unable to configure at runtime due to SQLite only allowing to configure prior EF instatiation.
        /// </summary>
        /// <param name="optionsBuilder"></param>
        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            try
            {
                // Skipped when the options constructor was used, so the provider those options set
                // is kept.
                if (!optionsBuilder.IsConfigured)
                {
                    string connStr = AppConfig.ConnectionStrings["IFsInit"].ConnectionString;
                    // Every "Source=" gets the "../" prefix, so "Data Source=IFsInit.db" becomes
                    // "Data Source=../IFsInit.db" and the file is resolved one directory above the
                    // process's working directory.
                    connStr = connStr.Replace(@"Source=", @"Source=../");
                    optionsBuilder.UseSqlite(connStr);
                }
            }
            catch(Exception ex)
            {
                // The error is logged, then the bare throw rethrows it with its original stack
                // trace intact.
                _logger.Error(ex, "Error during OnConfiguring of IFsInitContext");
                throw;
            }
        }

        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            try
            {
                // Declares Country as the only primary key of ProjectDataCountryLoad. The
                // anonymous-type form with one member is equivalent to HasKey(r => r.Country).
                modelBuilder.Entity<ProjectDataCountryLoad>().HasKey(r => new { r.Country });

                base.OnModelCreating(modelBuilder);
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "Error during OnModelCreating of IFsInitContext");
                throw;
            }
        }


        /// <summary>
        /// The set is protected, so callers reach these rows only through the typed properties
        /// above, each of which looks up its row by key with Find.
        /// </summary>
        protected virtual DbSet<ParameterBind> IFsInit { get; set; }

        protected virtual DbSet<ParameterBind2> LoadFull { get; set; }

        /// <summary>
        /// Unlike the two parameter sets, this set is exposed directly for queries within the
        /// assembly.
        /// </summary>
        internal virtual DbSet<ProjectDataCountryLoad> ProjectDataCountryLoad { get; set; }

        /// <summary>
        /// A single static logger is shared by all instances.
        /// </summary>
        private static Logger _logger = LogManager.GetCurrentClassLogger();
    }
}
