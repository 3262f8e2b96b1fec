/*
 * Maps a SQLite database into Entity Framework Core as one context, with a DbSet for each table
 * and composite keys for the tables that need them. When no options are passed in, OnConfiguring
 * reads the "IFs" connection string and points its data source one directory up. OnModelCreating
 * registers the multi-column keys before handing the builder to the base class. GetRegionDimension
 * reads the whole RegionIdNewFull table into a dimension whose buckets map each region id to its
 * name. Errors during configuration or model building are logged and then rethrown unchanged.
 */
namespace IFs.Data
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Microsoft.EntityFrameworkCore;
    using Microsoft.EntityFrameworkCore.ChangeTracking;
    using IFs;
    using NLog;

    /// <summary>
    /// Derives from SqliteContext rather than DbContext directly, so whatever that base adds sits
    /// under every query made through these sets.
    /// </summary>
    internal class IFsContext : SqliteContext
    {
        /// <summary>
        /// One static logger is shared by every instance, so messages from all contexts go to the
        /// same NLog logger named after this class.
        /// </summary>
        private static Logger _logger = LogManager.GetCurrentClassLogger();
        /// <summary>
        /// Passes no options, so the connection comes entirely from the fallback in OnConfiguring.
        /// </summary>
        public IFsContext()
        {
        }
        /// <summary>
        /// Options passed here that already name a provider make IsConfigured true, so
        /// OnConfiguring leaves them alone and the "IFs" connection string is never read.
        /// </summary>
        public IFsContext(DbContextOptions<IFsContext> options)
            : base(options)
        {
        }
        /// <summary>
        /// By EF Core convention each DbSet property name becomes the default table name for its
        /// entity type, so renaming a property changes the table it reads unless the entity type
        /// sets its own table name.
        /// </summary>
        internal virtual DbSet<IFsExogenousVarsGral> IFsExogenousVarsGral { get; set; }

        /// <summary>
        /// Each of these poverty-rate variants is its own entity type and so its own table; the
        /// sets differ only by type and share no mapping here.
        /// </summary>
        internal virtual DbSet<PovRateAgeBothSexes32IncLIS> PovRateAgeBothSexes32IncLIS { get; set; }
        internal virtual DbSet<PovRateAgeBothSexes32LIS> PovRateAgeBothSexes32LIS { get; set; }
        internal virtual DbSet<PovRateAgeMale32IncLIS> PovRateAgeMale32IncLIS { get; set; }
        internal virtual DbSet<PovRateAgeMale32LIS> PovRateAgeMale32LIS { get; set; }
        internal virtual DbSet<PovRateAgeFemale32IncLIS> PovRateAgeFemale32IncLIS { get; set; }
        internal virtual DbSet<PovRateAgeFemale32LIS> PovRateAgeFemale32LIS { get; set; }
        internal virtual DbSet<PovRateAgeBothSexes55IncLIS> PovRateAgeBothSexes55IncLIS { get; set; }
        internal virtual DbSet<PovRateAgeBothSexes55LIS> PovRateAgeBothSexes55LIS { get; set; }
        internal virtual DbSet<PovRateAgeMale55IncLIS> PovRateAgeMale55IncLIS { get; set; }
        internal virtual DbSet<PovRateAgeMale55LIS> PovRateAgeMale55LIS { get; set; }
        internal virtual DbSet<PovRateAgeFemale55IncLIS> PovRateAgeFemale55IncLIS { get; set; }
        internal virtual DbSet<PovRateAgeFemale55LIS> PovRateAgeFemale55LIS { get; set; }
        internal virtual DbSet<PovRateAgeBothSexesNPLIncLIS> PovRateAgeBothSexesNPLIncLIS { get; set; }
        internal virtual DbSet<PovRateAgeBothSexesNPLLIS> PovRateAgeBothSexesNPLLIS { get; set; }
        internal virtual DbSet<PovRateAgeBothSexes50MedEU> PovRateAgeBothSexes50MedEU { get; set; }

        internal virtual DbSet<PovRateAgeMaleNPLIncLIS> PovRateAgeMaleNPLIncLIS { get; set; }
        internal virtual DbSet<PovRateAgeMaleNPLLIS> PovRateAgeMaleNPLLIS { get; set; }
        internal virtual DbSet<PovRateAgeMale50MedEU> PovRateAgeMale50MedEU { get; set; }

        internal virtual DbSet<PovRateAgeFemaleNPLIncLIS> PovRateAgeFemaleNPLIncLIS { get; set; }
        internal virtual DbSet<PovRateAgeFemaleNPLLIS> PovRateAgeFemaleNPLLIS { get; set; }
        internal virtual DbSet<PovRateAgeFemale50MedEU> PovRateAgeFemale50MedEU { get; set; }

        /// <summary>
        /// Each Hist set is a separate entity type from its non-Hist partner, so the two are read
        /// and tracked independently.
        /// </summary>
        internal virtual DbSet<PovRateAgeFemaleHistNPL> PovRateAgeFemaleHistNPL { get; set; }
        internal virtual DbSet<PovRateAgeFemaleNPL> PovRateAgeFemaleNPL { get; set; }

        internal virtual DbSet<PovRateAgeMaleHistNPL> PovRateAgeMaleHistNPL { get; set; }
        internal virtual DbSet<PovRateAgeMaleNPL> PovRateAgeMaleNPL { get; set; }

        internal virtual DbSet<PovRateAgeBothSexesHistNPL> PovRateAgeBothSexesHistNPL { get; set; }
        internal virtual DbSet<PovRateAgeBothSexesNPL> PovRateAgeBothSexesNPL { get; set; }

        internal virtual DbSet<PovRateAgeFemaleHist55> PovRateAgeFemaleHist55 { get; set; }
        internal virtual DbSet<PovRateAgeFemale55> PovRateAgeFemale55 { get; set; }

        internal virtual DbSet<PovRateAgeMaleHist55> PovRateAgeMaleHist55 { get; set; }
        internal virtual DbSet<PovRateAgeMale55> PovRateAgeMale55 { get; set; }

        internal virtual DbSet<PovRateAgeBothSexesHist55> PovRateAgeBothSexesHist55 { get; set; }
        internal virtual DbSet<PovRateAgeBothSexes55> PovRateAgeBothSexes55 { get; set; }

        internal virtual DbSet<PovRateAgeFemaleHist32> PovRateAgeFemaleHist32 { get; set; }
        internal virtual DbSet<PovRateAgeFemale32> PovRateAgeFemale32 { get; set; }

        internal virtual DbSet<PovRateAgeMaleHist32> PovRateAgeMaleHist32 { get; set; }
        internal virtual DbSet<PovRateAgeMale32> PovRateAgeMale32 { get; set; }

        internal virtual DbSet<PovRateAgeBothSexesHist32> PovRateAgeBothSexesHist32 { get; set; }
        internal virtual DbSet<PovRateAgeBothSexes32> PovRateAgeBothSexes32 { get; set; }
        /// <summary>
        /// Its key is the pair ExogenousModelId and TableName, configured in OnModelCreating, so
        /// one model id can appear once per table name.
        /// </summary>
        internal virtual DbSet<IFsExogenousVars> IFsExogenousVars { get; set; }
        /// <summary>
        /// GetRegionDimension reads its region buckets from this set.
        /// </summary>
        internal virtual DbSet<RegionIdNewFull> RegionIdNewFull { get; set; }
        internal virtual DbSet<RegionalizationFull> RegionalizationFull { get; set; }
        internal virtual DbSet<PopAgeCohortCountryMale> PopAgeCohortCountryMale { get; set; }
        internal virtual DbSet<PopAgeCohortCountryMaleHist> PopAgeCohortCountryMaleHist { get; set; }

        internal virtual DbSet<PopAgeCohortCountryFemale> PopAgeCohortCountryFemale { get; set; }
        internal virtual DbSet<PopAgeCohortCountryFemaleHist> PopAgeCohortCountryFemaleHist { get; set; }
        internal virtual DbSet<PopAgeSingleCountryMale> PopAgeSingleCountryMale { get; set; }
        internal virtual DbSet<PopAgeSingleCountryMaleHist> PopAgeSingleCountryMaleHist { get; set; }
        internal virtual DbSet<PopAgeSingleCountryFemale> PopAgeSingleCountryFemale { get; set; }

        internal virtual DbSet<PopAgeSingleCountryFemaleHist> PopAgeSingleCountryFemaleHist { get; set; }
        internal virtual DbSet<PopFertilityCohortCountryFemale> PopFertilityCohortCountryFemale { get; set; }

        /// <summary>
        /// Declarations split over several lines behave the same as the one-line ones.
        /// </summary>
        internal virtual DbSet<PopFertilityCohortCountryFemaleHist>
            PopFertilityCohortCountryFemaleHist
        { get; set; }

        internal virtual DbSet<PopMortalityCohortCountryMale> PopMortalityCohortCountryMale { get; set; }

        internal virtual DbSet<PopMortalityCohortCountryMaleHist>
            PopMortalityCohortCountryMaleHist
        { get; set; }

        internal virtual DbSet<PopMortalityCohortCountryFemale> PopMortalityCohortCountryFemale { get; set; }

        internal virtual DbSet<PopMortalityCohortCountryFemaleHist>
            PopMortalityCohortCountryFemaleHist
        { get; set; }
        internal virtual DbSet<HealthYLDComMatPerCohortCountryMale> HealthYLDComMatPerCohortCountryMale { get; set; }

        internal virtual DbSet<HealthYLDComMatPerCohortCountryFemale>
            HealthYLDComMatPerCohortCountryFemale
        { get; set; }

        internal virtual DbSet<HealthYLDNonComDisCohortCountryMale> HealthYLDNonComDisCohortCountryMale { get; set; }

        internal virtual DbSet<HealthYLDNonComDisCohortCountryFemale>
            HealthYLDNonComDisCohortCountryFemale
        { get; set; }

        internal virtual DbSet<HealthYLDInjuriesCohortCountryMale> HealthYLDInjuriesCohortCountryMale { get; set; }

        internal virtual DbSet<HealthYLDInjuriesCohortCountryFemale> HealthYLDInjuriesCohortCountryFemale
        { get; set; }
        internal virtual DbSet<EducAttainNoEducMaleCountry> EducAttainNoEducMaleCountry { get; set; }
        internal virtual DbSet<EducAttainNoEducFemaleCountry> EducAttainNoEducFemaleCountry { get; set; }
        internal virtual DbSet<EducAttainNoEducTotalCountry> EducAttainNoEducTotalCountry { get; set; }
        internal virtual DbSet<EducAttainPriIncompleteMaleCountry> EducAttainPriIncompleteMaleCountry { get; set; }

        internal virtual DbSet<EducAttainPriIncompleteFemaleCountry>
            EducAttainPriIncompleteFemaleCountry
        { get; set; }

        internal virtual DbSet<EducAttainPriIncompleteTotalCountry> EducAttainPriIncompleteTotalCountry { get; set; }

        internal virtual DbSet<EducAttainPriCompleteMaleCountry> EducAttainPriCompleteMaleCountry { get; set; }

        internal virtual DbSet<EducAttainPriCompleteFemaleCountry>
            EducAttainPriCompleteFemaleCountry
        { get; set; }

        internal virtual DbSet<EducAttainPriCompleteTotalCountry> EducAttainPriCompleteTotalCountry { get; set; }

        internal virtual DbSet<EducAttainSecLowerMaleCountry> EducAttainSecLowerMaleCountry { get; set; }

        internal virtual DbSet<EducAttainSecLowerFemaleCountry> EducAttainSecLowerFemaleCountry { get; set; }

        internal virtual DbSet<EducAttainSecLowerTotalCountry> EducAttainSecLowerTotalCountry { get; set; }

        internal virtual DbSet<EducAttainSecUpperMaleCountry> EducAttainSecUpperMaleCountry { get; set; }

        internal virtual DbSet<EducAttainSecUpperFemaleCountry> EducAttainSecUpperFemaleCountry { get; set; }

        internal virtual DbSet<EducAttainSecUpperTotalCountry> EducAttainSecUpperTotalCountry { get; set; }

        internal virtual DbSet<EducAttainTertiaryMaleCountry> EducAttainTertiaryMaleCountry { get; set; }
        internal virtual DbSet<EducAttainTertiaryFemaleCountry> EducAttainTertiaryFemaleCountry { get; set; }

        internal virtual DbSet<EducAttainTertiaryTotalCountry> EducAttainTertiaryTotalCountry { get; set; }
        /// <summary>
        /// GroupingFull and GList have composite keys set in OnModelCreating; the other two here
        /// rely on conventions outside this class.
        /// </summary>
        internal virtual DbSet<GroupIDNewFull> GroupIDNewFull { get; set; }
        internal virtual DbSet<GroupingFull> GroupingFull { get; set; }
        internal virtual DbSet<GList> GList { get; set; }
        internal virtual DbSet<GListID> GListID { get; set; }

        /// <summary>
        /// GlobalParameters, GlobalParametersHist, GlobalParametersMult and
        /// GlobalParametersMultHist all use the same three-part key defined below.
        /// </summary>
        internal virtual DbSet<GlobalParameters> GlobalParameters { get; set; }

        internal virtual DbSet<GlobalParametersHist> GlobalParametersHist { get; set; }

        internal virtual DbSet<GlobalParametersMult> GlobalParametersMult { get; set; }

        internal virtual DbSet<GlobalParametersMultHist> GlobalParametersMultHist { get; set; }

        /// <summary>
        /// Keyed on every one of its listed value columns, so a row is identified only by the full
        /// combination of values.
        /// </summary>
        internal virtual DbSet<GlobalParametersMultiple> GlobalParametersMultiple { get; set; }

        internal virtual DbSet<GlobalParametersMultipleHist> GlobalParametersMultipleHist { get; set; }

        internal virtual DbSet<CountryParameters> CountryParameters { get; set; }

        internal virtual DbSet<GlobalParametersMultipleCols> GlobalParametersMultipleCols { get; set; }
        internal virtual DbSet<GlobalParametersPolityRegions> GlobalParametersPolityRegions { get; set; }
        internal virtual DbSet<GlobalParametersTimeSeriesLong> GlobalParametersTimeSeriesLong { get; set; }

        internal virtual DbSet<AgGlobalFeedtoDomSuppRatios> AgGlobalFeedtoDomSuppRatios { get; set; }
        internal virtual DbSet<GTAPSectorConversion> GTAPSectorConversion { get; set; }

        internal virtual DbSet<IOThresholds> IOThresholds { get; set; }
        internal virtual DbSet<IOThresholdsHist> IOThresholdsHist { get; set; }
        internal virtual DbSet<CountryTranslation> CountryTranslation { get; set; }

        internal virtual DbSet<Economic> Economic { get; set; }
        internal virtual DbSet<SwingStates> SwingStates { get; set; }
        internal virtual DbSet<AIInit> AIInit { get; set; }
        internal virtual DbSet<Contiguity> Contiguity { get; set; }

        internal virtual DbSet<TerritorialDisputes> TerritorialDisputes { get; set; }
        internal virtual DbSet<CountryWasColonyOf> CountryWasColonyOf { get; set; }
        internal virtual DbSet<HealthDetailedDeathsCtry> HealthDetailedDeathsCtry { get; set; }
        internal virtual DbSet<HealthWHOLowGDPModel> HealthWHOLowGDPModel { get; set; }
        internal virtual DbSet<SocialHist> SocialHist { get; set; }

        internal virtual DbSet<WVSCohortWave2> WVSCohortWave2 { get; set; }
        /// <summary>
        /// The property name differs from the entity type name, so by convention the table read is
        /// CulturalParameters2 unless CulturalParameters itself names a table.
        /// </summary>
        internal virtual DbSet<CulturalParameters> CulturalParameters2 { get; set; }

        internal virtual DbSet<IOEngelAlphaCoefs> IOEngelAlphaCoefs { get; set; }

        internal virtual DbSet<HealthGBDDeaths> HealthGBDDeaths { get; set; }
        internal virtual DbSet<HealthGBDYLD> HealthGBDYLD { get; set; }
        internal virtual DbSet<IncConSav> IncConSav { get; set; }

        internal virtual DbSet<HealthProxDrivRRsList> HealthProxDrivRRsList { get; set; }
        internal virtual DbSet<HealthProxDrivRRs> HealthProxDrivRRs { get; set; }
        internal virtual DbSet<HealthProxDrivRRsBlack> HealthProxDrivRRsBlack { get; set; }
        internal virtual DbSet<HealthProxDrivRRsHH> HealthProxDrivRRsHH { get; set; }
        internal virtual DbSet<HealthProxDrivRRsHL> HealthProxDrivRRsHL { get; set; }
        internal virtual DbSet<HealthProxDrivRRsHM> HealthProxDrivRRsHM { get; set; }
        internal virtual DbSet<HealthProxDrivRRsLH> HealthProxDrivRRsLH { get; set; }
        internal virtual DbSet<HealthProxDrivRRsLL> HealthProxDrivRRsLL { get; set; }
        internal virtual DbSet<HealthProxDrivRRsML> HealthProxDrivRRsML { get; set; }
        internal virtual DbSet<HealthProxDrivRRsOlofin> HealthProxDrivRRsOlofin { get; set; }
        internal virtual DbSet<HealthProxDrivRRsOlofinHigh> HealthProxDrivRRsOlofinHigh { get; set; }
        internal virtual DbSet<HealthProxDrivRRsOlofinLow> HealthProxDrivRRsOlofinLow { get; set; }
        internal virtual DbSet<HealthProxDrivRRsOlofinW4A> HealthProxDrivRRsOlofinW4A { get; set; }

        /// <summary>
        /// The communicable-disease sets use a two-part key; the non-communicable and injury sets
        /// add Group as a third part.
        /// </summary>
        internal virtual DbSet<HealthMortFactorCommDisMale> HealthMortFactorCommDisMale { get; set; }
        internal virtual DbSet<HealthMortFactorCommDisFemale> HealthMortFactorCommDisFemale { get; set; }
        internal virtual DbSet<HealthMortFactorNonCommDisMale> HealthMortFactorNonCommDisMale { get; set; }
        internal virtual DbSet<HealthMortFactorNonCommDisFemale> HealthMortFactorNonCommDisFemale { get; set; }
        internal virtual DbSet<HealthMortFactorInjuryMale> HealthMortFactorInjuryMale { get; set; }
        internal virtual DbSet<HealthMortFactorInjuryFemale> HealthMortFactorInjuryFemale { get; set; }

        internal virtual DbSet<HealthDetailed5YearsDeathsRegs> HealthDetailed5YearsDeathsRegs { get; set; }

        internal virtual DbSet<HealthMortRatios> HealthMortRatios { get; set; }
        internal virtual DbSet<HealthCostByType> HealthCostByType { get; set; }
        internal virtual DbSet<SharedRiversCountry> SharedRiversCountry { get; set; }
        internal virtual DbSet<GovConflict> GovConflict { get; set; }
        internal virtual DbSet<Currency> Currency { get; set; }
        internal virtual DbSet<TariffRatePerSectorCountry> TariffRatePerSectorCountry { get; set; }
        internal virtual DbSet<TariffRevPerSectorCountry> TariffRevPerSectorCountry { get; set; }

        /// <summary>
        /// These poverty sets have no keys configured in this class, so their keys come from
        /// conventions or attributes on the entity types.
        /// </summary>
        internal virtual DbSet<PovAgeSexGeneric> PovAgeSexGeneric { get; set; }
        internal virtual DbSet<PovRateAgeBothSexes> PovRateAgeBothSexes { get; set; }
        internal virtual DbSet<PovRateAgeBothSexesHist> PovRateAgeBothSexesHist { get; set; }
        internal virtual DbSet<PovRateAgeBothSexesUN> PovRateAgeBothSexesUN { get; set; }
        internal virtual DbSet<PovRateAgeMale> PovRateAgeMale { get; set; }
        internal virtual DbSet<PovRateAgeMaleHist> PovRateAgeMaleHist { get; set; }
        internal virtual DbSet<PovRateAgeMaleUN> PovRateAgeMaleUN { get; set; }
        internal virtual DbSet<PovRateAgeFemale> PovRateAgeFemale { get; set; }
        internal virtual DbSet<PovRateAgeFemaleHist> PovRateAgeFemaleHist { get; set; }
        internal virtual DbSet<PovRateAgeFemaleUN> PovRateAgeFemaleUN { get; set; }

        internal virtual DbSet<EnergyNoProductionCountries> EnergyNoProductionCountries { get; set; }

        /// <summary>
        /// Builds the region dimension from the RegionIdNewFull set of this context: the bucket
        /// keys are the row ids converted to short and the values are the region names.
        /// </summary>
        public IDimension GetRegionDimension()
        {
            var dim = new DimensionBind();
            dim.Id            = DataExtensions.DIM_REGION;
            dim.Name          = DataExtensions.DIM_REGION_NAME;
            // A SortedList keeps buckets ordered by id whatever order the rows arrive in, and its
            // Add throws ArgumentException when two rows give the same short key, so duplicate ids
            // stop the build.
            dim.Buckets         = new SortedList<short, string>();
            using (var db = new IFsContext())
            {
                // ToList loads every row first, then each one adds one bucket; with an empty table
                // the dimension comes back with no buckets.
                RegionIdNewFull.ToList().ForEach(e => dim.Buckets.Add((short)e.Id, e.RegionName));
            }
            return dim;
        }
        /// <summary>
        /// EF Core calls this during context initialization; it only supplies a connection when
        /// none was passed to the constructor.
        /// </summary>
        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            try
            {
                // Skipping this branch when options are already configured keeps a caller's
                // provider and connection from being overwritten.
                if (!optionsBuilder.IsConfigured)
                {
                    // The connection string is read by name from AppConfig on each unconfigured
                    // context.
                    var connection = AppConfig.ConnectionStrings["IFs"].ConnectionString;
                    // Rewrites the data source to one directory up: "Data Source=IFs.db" becomes
                    // "Data Source=../IFs.db", so a relative file resolves against the parent of
                    // the working directory; every occurrence of "Source=" in the string is
                    // rewritten.
                    connection = connection.Replace("Source=", "Source=../");
                    // Registers the SQLite provider with the rewritten connection string on this
                    // builder.
                    optionsBuilder.UseSqlite(connection);
                }
            }
            catch (Exception ex)
            {
                // The failure is logged here so it is recorded even if a caller swallows it.
                _logger.Error(ex, "Error during OnConfiguring of IFsContext");
                // A bare throw keeps the original exception and stack trace for the caller.
                throw;
            }
        }
        /// <summary>
        /// EF Core caches the built model per context type, so this normally runs once, on first
        /// use of any IFsContext, and a failure here surfaces at that first use.
        /// </summary>
        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            try
            {
                // One grouping row per pair of group and region, so a region can belong to many
                // groups but only once to each.
                modelBuilder.Entity<GroupingFull>().HasKey(r => new { r.GroupId, r.RegionId });

                // The key order here is GListCode, RegionName, MemberOrder; a region name may
                // repeat in a list as long as MemberOrder differs.
                modelBuilder.Entity<GList>().HasKey(r => new
                    {
                        r.GListCode,
                        r.RegionName,
                        r.MemberOrder,
                    }
                );

                // A parameter name can repeat across rows as long as the pair Dimension and
                // Dimension2 differs; the next three sets follow the same rule.
                modelBuilder.Entity<GlobalParameters>().HasKey(
                    r => new { r.ParameterName, r.Dimension, r.Dimension2 }
                );

                modelBuilder.Entity<GlobalParametersHist>().HasKey(
                    r => new { r.ParameterName, r.Dimension, r.Dimension2 }
                );

                modelBuilder.Entity<GlobalParametersMult>().HasKey(
                    r => new { r.ParameterName, r.Dimension, r.Dimension2 }
                );

                modelBuilder.Entity<GlobalParametersMultHist>().HasKey(
                    r => new { r.ParameterName, r.Dimension, r.Dimension2 }
                );

                // Forty-four columns make up this key, so EF Core treats two rows as the same
                // entity only when all forty-four values match.
                modelBuilder.Entity<GlobalParametersMultiple>().HasKey(
                    r => new
                    {
                        r.ELASTRPR1,
                        r.ELASTRPR2,
                        r.ELASTRPR3,
                        r.ELASTRPR4,
                        r.ELASTRPR5,
                        r.ELASTRPR6,
                        r.ETECHADV1,
                        r.ETECHADV2,
                        r.ETECHADV3,
                        r.ETECHADV4,
                        r.ETECHADV5,
                        r.ETECHADV6,
                        r.ETECHADV7,
                        r.LKE1,
                        r.LKE2,
                        r.LKE3,
                        r.LKE4,
                        r.LKE5,
                        r.LKE6,
                        r.LKS1,
                        r.LKS2,
                        r.LKS3,
                        r.LKS4,
                        r.LKS5,
                        r.LKS6,
                        r.MFPLEADR1,
                        r.MFPLEADR2,
                        r.MFPLEADR3,
                        r.MFPLEADR4,
                        r.MFPLEADR5,
                        r.MFPLEADR6,
                        r.RDI1,
                        r.RDI2,
                        r.RDI3,
                        r.RDI4,
                        r.RDINR1,
                        r.RDINR2,
                        r.RDINR3,
                        r.RDINR4,
                        r.WAP1,
                        r.WAP2,
                        r.WAP3,
                        r.WORLDAP1,
                        r.WORLDAP2,
                    }
                );

                // This key has forty-three columns, the same list as GlobalParametersMultiple
                // without WAP3, so the two lists are not interchangeable when either is edited.
                modelBuilder.Entity<GlobalParametersMultipleHist>().HasKey(
                    r => new
                    {
                        r.ELASTRPR1,
                        r.ELASTRPR2,
                        r.ELASTRPR3,
                        r.ELASTRPR4,
                        r.ELASTRPR5,
                        r.ELASTRPR6,
                        r.ETECHADV1,
                        r.ETECHADV2,
                        r.ETECHADV3,
                        r.ETECHADV4,
                        r.ETECHADV5,
                        r.ETECHADV6,
                        r.ETECHADV7,
                        r.LKE1,
                        r.LKE2,
                        r.LKE3,
                        r.LKE4,
                        r.LKE5,
                        r.LKE6,
                        r.LKS1,
                        r.LKS2,
                        r.LKS3,
                        r.LKS4,
                        r.LKS5,
                        r.LKS6,
                        r.MFPLEADR1,
                        r.MFPLEADR2,
                        r.MFPLEADR3,
                        r.MFPLEADR4,
                        r.MFPLEADR5,
                        r.MFPLEADR6,
                        r.RDI1,
                        r.RDI2,
                        r.RDI3,
                        r.RDI4,
                        r.RDINR1,
                        r.RDINR2,
                        r.RDINR3,
                        r.RDINR4,
                        r.WAP1,
                        r.WAP2,
                        r.WORLDAP1,
                        r.WORLDAP2,
                    }
                );

                // The key is an ordered pair, so region A adjacent to B and B adjacent to A are
                // separate rows.
                modelBuilder.Entity<Contiguity>().HasKey(
                    r => new { r.Region, r.Region_Adjacent }
                );

                // Also an ordered pair: a dispute stored as A with B does not also match B with A.
                modelBuilder.Entity<TerritorialDisputes>().HasKey(
                    r => new { r.Region, r.Region_Dispute }
                );

                // One row per country, sex and cause, with the lowercase sex property named as the
                // entity type declares it.
                modelBuilder.Entity<HealthDetailedDeathsCtry>().HasKey(
                    r => new { r.Country, r.sex, r.CauseID }
                );

                // Male and female communicable-disease factors each keep one row per cohort and
                // income type.
                modelBuilder.Entity<HealthMortFactorCommDisMale>().HasKey(
                    r => new { r.Cohort, r.IncomeType }
                );

                modelBuilder.Entity<HealthMortFactorCommDisFemale>().HasKey(
                    r => new { r.Cohort, r.IncomeType }
                );

                // Group is added to the key here, so one cohort and income type can hold one row
                // per group.
                modelBuilder.Entity<HealthMortFactorNonCommDisMale>().HasKey(
                    r => new { r.Cohort, r.IncomeType, r.Group }
                );

                modelBuilder.Entity<HealthMortFactorNonCommDisFemale>().HasKey(
                    r => new { r.Cohort, r.IncomeType, r.Group }
                );

                modelBuilder.Entity<HealthMortFactorInjuryMale>().HasKey(
                    r => new { r.Cohort, r.IncomeType, r.Group }
                );

                modelBuilder.Entity<HealthMortFactorInjuryFemale>().HasKey(
                    r => new { r.Cohort, r.IncomeType, r.Group }
                );

                // One row per region, type and sex.
                modelBuilder.Entity<HealthDetailed5YearsDeathsRegs>().HasKey(
                    r => new { r.RegionId, r.TypeId, r.Sex }
                );

                // Four-part key: each country, disease, gender and age combination holds one ratio
                // row.
                modelBuilder.Entity<HealthMortRatios>().HasKey(
                    r => new { r.Country, r.Disease, r.Gender, r.Age }
                );

                // One cost row per type and country index.
                modelBuilder.Entity<HealthCostByType>().HasKey(
                    r => new { r.TypeId, r.CountryIdx }
                );

                // Keyed by code, gender and group name together.
                modelBuilder.Entity<HealthGBDYLD>().HasKey(
                    r => new { r.Code, r.Gender, r.GroupName }
                );

                // The pair of country numbers is ordered, so the reverse pair is a distinct key.
                modelBuilder.Entity<SharedRiversCountry>().HasKey(
                    r => new { r.CountryACowNumber, r.CountryBCowNumber }
                );

                // Adding Year lets the same pair of countries appear once per year.
                modelBuilder.Entity<GovConflict>().HasKey(
                    r => new { r.Country1, r.Country2, r.Year }
                );

                // Loading two rows with the same model id and table name into one context makes EF
                // Core throw when it tracks the second.
                modelBuilder.Entity<IFsExogenousVars>().HasKey(
                    r => new { r.ExogenousModelId, r.TableName }
                );

                // The general exogenous variables are keyed by variable name within table name.
                modelBuilder.Entity<IFsExogenousVarsGral>().HasKey(
                    r => new { r.VarName, r.TableName }
                );

                // Runs after the keys above are registered, handing the builder to SqliteContext
                // for any configuration it adds.
                base.OnModelCreating(modelBuilder);
            }
            catch (Exception ex)
            {
                // Model-building errors are logged before rethrowing, since otherwise they surface
                // only as a failure on first use of the context.
                _logger.Error(ex, "Error during OnModelCreating of IFsContext");
                throw;
            }
        }
    }
}
