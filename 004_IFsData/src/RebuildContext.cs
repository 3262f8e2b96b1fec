/*
 * Loads the model's start-up parameters, regionalization, dimensions, variables and regressions
 * from several database contexts once, in the constructor, and then serves them read-only along
 * with historical series lookups. The year range depends on the context mode: FirstYear and
 * LastYear switch between history and forecast values, and the time dimension is rebuilt whenever
 * Mode changes, so Query and the regionalized series keys use the current first year. Series
 * values come from GetHistSeries, which validates bucket selections, builds a series name and
 * hands it to the aggregator registered for the variable. Aggregator types must be registered
 * before the lazily built service provider is first used. Estimators and cached assets can be
 * changed at any time.
 */
using Microsoft.Extensions.DependencyInjection;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

#pragma warning disable CS8618 // Non-nullable field must contain a non-null value when exiting constructor. Consider declaring as nullable.


namespace IFs.Data
{
    internal class RebuildContext : IRebuildContext
    {
        /// <summary>
        /// Selects history or forecast years through HistoricMode; change it only through Mode so
        /// the time dimension stays in step.
        /// </summary>
        private ContextMode _mode;

        #region start-up parameters

        /// <summary>
        /// Copied from the init context in the constructor and not changed afterwards; each is
        /// exposed through a matching read-only property below.
        /// </summary>
        private readonly bool _DevelopmentMode;
        private readonly short _first_year_history;
        private readonly short _last_year_history;
        private readonly short _first_year_forecast;
        private readonly short _last_year_forecast;
        /// <summary>
        /// Set to the first forecast year, whichever mode is active.
        /// </summary>
        private readonly short _base_year;

        private readonly string _sMigrationRateTbl;
        private readonly string _sMigrationTbl;

        private readonly short _NCohorts;
        private readonly short _LastCohortFert;
        private readonly short _LastYearMigration;
        private readonly string _SupplementalDataFile;
        private readonly string _SupplementalHistoricDataFile;
        /// <summary>
        /// Folder paths derived from the start directory; the put root equals the read root, so
        /// PutDataFileDir and DataFileDir hold the same string.
        /// </summary>
        private readonly string _PutFdrv;
        private readonly string _FDRV;
        private readonly string _StartDirec;
        private readonly string _PutDataFileDir;
        private readonly string _DataFileDir;
        private readonly string _DataFileSubDir;
        private readonly string _PutFdrvRun;
        private readonly string _ResFileSubDir;
        /// <summary>
        /// The five infrastructure counts that follow are left at 0 unless this value is greater
        /// than -3 when read.
        /// </summary>
        private readonly short _NInfraIndexTradComp;
        private readonly short _NInfraIndexICTComp;
        private readonly short _NInfraIndTranComp;
        private readonly short _NInfraIndElecComp;
        private readonly short _NInfraIndWatSanComp;
        private readonly short _NInfraType;
        private readonly short _NSec;
        private readonly short _NSkill;
        private readonly short _NIOMatrices;
        private readonly short _NumbCulReg;
        private readonly short _MaxReg;
        private readonly string _ActiveBase;
        private readonly short _ConstantDollarsYear;
        private readonly short _NGender;
        private readonly short _NPriGr;

        #endregion

        #region data model

        /// <summary>
        /// Country name to region id, built from the full regionalization.
        /// </summary>
        private readonly IDictionary<string, int> _regionalization;
        /// <summary>
        /// Variables by name; GetVariable and the bucket checks in GetHistSeries read from it.
        /// </summary>
        private readonly IDictionary<string, IVariable> _variables;
        /// <summary>
        /// Dimensions by id, starting with the generated time dimension and the region dimension;
        /// the time entry is replaced whenever Mode changes.
        /// </summary>
        private readonly IDictionary<int, IDimension> _dimensions;
        /// <summary>
        /// Regressions grouped by name, each group ordered by input name.
        /// </summary>
        private readonly IDictionary<string, IReadOnlyList<IRegression>> _regressions;

        /// <summary>
        /// Historical series sources for single-country and dyadic series; every slice and dice
        /// lookup below goes through one of these two.
        /// </summary>
        private readonly IFsHistSeriesContext dbHistSeries;
        private readonly IFsHistSeriesDyadicContext dbHistSeriesDyad;

        #endregion

        /// <summary>
        /// Not null: the setter turns null into the null estimator, so GetEstimator always returns
        /// an instance.
        /// </summary>
        private SeriesEstimator _default_estimator = ContextService.NULL_ESTIMATOR;
        public CoalescePolicy DefaultPolicy { get; set; }
        public SeriesEstimator DefaultEstimator
        {
            get => _default_estimator;
            set
            {
                if (value == null) _default_estimator = ContextService.NULL_ESTIMATOR;
                else _default_estimator = value;
            }
        }
        /// <summary>
        /// Per-series estimators keyed either by full series name or by bare variable name.
        /// </summary>
        private readonly IDictionary<string, SeriesEstimator> _estimators =
            new Dictionary<string, SeriesEstimator>();
        /// <summary>
        /// Resolves in three steps: the exact series name, then the part before the first
        /// underscore, then DefaultEstimator. For "POP_Male" with only "POP" registered, the first
        /// lookup misses and "POP" is found; a name starting with an underscore skips the second
        /// step because locDash must be positive.
        /// </summary>
        public SeriesEstimator GetEstimator(string seriesName)
        {
            if (_estimators.TryGetValue(seriesName, out SeriesEstimator estimator))
            {
                return estimator;
            } // else, if possible, fall back on the top dimension value.
            int locDash = seriesName.IndexOf("_");
            if ((locDash > 0) && _estimators.TryGetValue(seriesName.Substring(0, locDash), out estimator))
            {
                return estimator;
            } // else
            return DefaultEstimator;
        }
        /// <summary>
        /// The variable part of the name must be a known variable or an ArgumentException is
        /// thrown; passing null removes the entry so lookups fall back again.
        /// </summary>
        public void PutEstimator(string seriesName, SeriesEstimator estimator)
        {
            int locDash = seriesName.IndexOf("_");
            string variableName = locDash>0 ? seriesName.Substring(0, locDash) : seriesName;
            if (!VariableNames.Contains(variableName))
                throw new ArgumentException("No such variable "+variableName+".");
            if (estimator == null) {
                _estimators.Remove(seriesName);
            } else {
                _estimators[seriesName] = estimator;
            }
        }

        /// <summary>
        /// Holds a type resolved from the service provider, not an instance; it can only be changed
        /// before the provider is built.
        /// </summary>
        private Type _default_aggregator = ContextService.NOP[CoalescePolicy.Null];
        public Type DefaultAggregator
        {
            get => _default_aggregator;
            set
            {
                // The provider registers the aggregator types once when it is built, so a later
                // change could not be resolved; this throws instead.
                if (_components.IsValueCreated)
                    throw new NotSupportedException("Cannot set default aggregator after initialization.");
                if (value == null) _default_aggregator = ContextService.NOP[CoalescePolicy.Null];
                else _default_aggregator = value;
            }
        }
        private readonly IDictionary<string, Type> _aggregators =
            new Dictionary<string, Type>();
        /// <summary>
        /// Falls back to DefaultAggregator when the variable has no entry, and resolves the type
        /// through the lazy provider, which is built on the first call and freezes further
        /// aggregator changes.
        /// </summary>
        public IAggregator GetAggregator(string variableName)
        {
            Type aggregatorType;
            if (!_aggregators.TryGetValue(variableName, out aggregatorType))
                aggregatorType = DefaultAggregator;
            return _components.Value.GetService(aggregatorType) as IAggregator;
        }
        /// <summary>
        /// Registering DummyAggregator removes the variable's entry so it uses the default; any
        /// other type must be a concrete IAggregator. Call this before Components or GetAggregator
        /// is first used.
        /// </summary>
        public void PutAggregator(string variableName, Type aggregatorType)
        {
            if (_components.IsValueCreated)
                throw new NotSupportedException("Cannot put aggregators after initialization.");
            if (!VariableNames.Contains(variableName))
                throw new ArgumentException("No such variable "+variableName+".");
            if (typeof(DummyAggregator).IsEquivalentTo(aggregatorType))
            {
                _aggregators.Remove(variableName);
            } else {
                if (aggregatorType.IsAbstract)
                    throw new ArgumentException(aggregatorType.FullName+" is an abstract type.");
                if (!typeof(IAggregator).IsAssignableFrom(aggregatorType))
                    throw new ArgumentException(aggregatorType.FullName+" is not an IAggregator.");
                _aggregators[variableName] = aggregatorType;
            }
        }

        /// <summary>
        /// Built on first access from DefaultAggregator and the registered aggregator types, each
        /// registered as a singleton of its own type.
        /// </summary>
        private readonly Lazy<IServiceProvider> _components;

        /// <summary>
        /// Asset cache shared by Store, Fetch and Evict; storing under an existing key replaces the
        /// value.
        /// </summary>
        private IDictionary<string, Object> _cache =
            new Dictionary<string, Object>();
        public void Store(string key, object value)
        {
            Debug.WriteLine("caching asset " + key + ".");
            _cache[key] = value;
        }
        /// <summary>
        /// Throws KeyNotFoundException for a missing key and InvalidCastException when the stored
        /// object is not a T.
        /// </summary>
        public T Fetch<T>(string key)
        {
            Debug.WriteLine("fetching asset " + key + ".");
            if (_cache.TryGetValue(key, out Object val))
            {
                return (T)val;
            } else throw new KeyNotFoundException("Asset "+key+" is not found.");
        }
        /// <summary>
        /// Removing a key that is not present does nothing.
        /// </summary>
        public void Evict(string key)
        {
            Debug.WriteLine("evicting asset " + key + ".");
            _cache.Remove(key);
        }

        public ExecutionStage Stage => ExecutionStage.Rebuild;
        public IServiceProvider Components => _components.Value;

        /// <summary>
        /// Order matters: the mode and the year fields must be set before getTimeDimension runs,
        /// since it reads FirstYear and LastYear, which depend on both.
        /// </summary>
        public RebuildContext(ContextMode mode = ContextMode.Future)
        {
            Debug.WriteLine("initializing rebuild context");
            Debug.Indent();
            _mode = mode;

            IDimension regionDimension;
            IDimension timeDimension;

            #region observables

            Debug.WriteLine("- fetching init parameters from IFsInit");
            // The init context is disposed once its values are copied, so later reads come from
            // the fields.
            using (IFsInitContext ctx = new IFsInitContext())
            {
                _DevelopmentMode = ctx.DevelopmentMode;
                _first_year_history = ctx.FirstYearHistory;
                _last_year_history = ctx.LastYearHistory;
                _first_year_forecast = ctx.FirstYearForecast;
                _last_year_forecast = ctx.LastYearForecast;
                // The base year follows the first forecast year rather than the mode.
                _base_year = _first_year_forecast;

                _sMigrationRateTbl = ctx.MigrationRateTbl;
                _sMigrationTbl = ctx.MigrantsTbl;

                _LastYearMigration = ctx.LastYearMigration;
                _NCohorts = ctx.NCohorts;
                _LastCohortFert = ctx.LastCohortFert;
                _SupplementalDataFile = ctx.SupplementalDataFile;
                _SupplementalHistoricDataFile = ctx.SupplementalHistoricDataFile;
                _DataFileSubDir = ctx.DataFileSubDir;
                _ResFileSubDir = ctx.ResFileSubDir;
                _NInfraIndexTradComp = ctx.NInfraIndexTradComp;
                // When this test fails, the five infrastructure counts keep their default of 0.
                if (_NInfraIndexTradComp > -3)
                {
                    _NInfraIndexICTComp = ctx.NInfraIndexICTComp;
                    _NInfraIndTranComp = ctx.NInfraIndTranComp;
                    _NInfraIndElecComp = ctx.NInfraIndElecComp;
                    _NInfraIndWatSanComp = ctx.NInfraIndWatSanComp;
                    _NInfraType = ctx.NInfraType;
                }
                _NSec = ctx.NSec;
                _NSkill = ctx.NSkill;
                _NIOMatrices = ctx.NIOMatrices;
                _NumbCulReg = ctx.NumbCulReg;
                _MaxReg = ctx.MaxReg;

                // Removes build output folder segments from the executable's base directory so
                // that what remains is the working root; each Replace has an effect only when its
                // segment is present, and the data and result subfolders are appended to the
                // result.
                _StartDirec = AppDomain.CurrentDomain.BaseDirectory.Replace("Code.Ifs-Translation\\bin\\Debug\\net471\\", "");
                _StartDirec = _StartDirec.Replace("net471\\", "");
                _StartDirec = _StartDirec.Replace("Code.Ifs-Translation\\bin\\Debug\\net8\\", "");
                _StartDirec = _StartDirec.Replace("net8\\", "");
                _StartDirec = _StartDirec.Replace("net8/", "");
                _FDRV = _StartDirec;
                _PutFdrv = _FDRV;  // can put some copies of files in different places if needed. SaveSelective.cs
                // Plain string concatenation: the subfolder values must carry their own
                // separators, and both data paths come out identical because the put root equals
                // the read root.
                _PutDataFileDir = _PutFdrv + _DataFileSubDir;
                _DataFileDir = _FDRV + _DataFileSubDir;
                _PutFdrvRun = _FDRV + _ResFileSubDir;

                _ActiveBase = ctx.ActiveBase;
                _ConstantDollarsYear = ctx.ConstantDollarsYear;
                _NGender = ctx.NGender;
                _NPriGr = ctx.NPriGr;
            }

            #endregion

            #region regionalization

            Debug.WriteLine("- fetching regionalization from IFs");
            using (IFsContext rctx = new IFsContext())
            {
                // ToDictionary throws if a country name repeats.
                _regionalization = rctx.RegionalizationFull.ToDictionary(e => e.CountryName, e => e.RegionId);
                regionDimension = rctx.GetRegionDimension();
            }

            #endregion

            #region dimensions

            Debug.WriteLine("- fetching dimensions from IFs.grp");
            // The time dimension is generated from the current year range, not read from the
            // database.
            timeDimension = getTimeDimension();

            using (IFsGrpContext dctx = new IFsGrpContext()) {
                // Time and region come first; ToDictionary throws if any id repeats among them and
                // the database dimensions.
                _dimensions = new IDimension[] { timeDimension, regionDimension }.Concat(dctx.All)
                    .ToDictionary(d => d.Id, d => d);
            }

            #endregion

            #region variables

            Debug.WriteLine("- fetching variables from IFsVar");
            using (IFsVarContext vctx = new IFsVarContext())
            {
                // Variable names must be unique or ToDictionary throws.
                _variables = vctx.All.ToDictionary(v => v.Name, v => v);
            }

            #endregion

            #region regressions

            Debug.WriteLine("- fetching unary regressions from TablFunc");
            _regressions = new Dictionary<string, IReadOnlyList<IRegression>>();
            using (TablFuncContext fctx = new TablFuncContext())
            {
                // Each group is stored sorted by InputName, so GetRegression and Regressions
                // return its entries in that order.
                IEnumerable<IGrouping<string, IRegression>> groups = fctx.All.GroupBy(r => r.Name);
                foreach (var group in groups.Select(g => g))
                {
                    _regressions.Add(group.Key, group.OrderBy(reg => reg.InputName).ToArray());
                }
            }
            Debug.WriteLine("- fetching multivariate regressions from AnalFunc");
            using (AnalFuncContext fctx = new AnalFuncContext())
            {
                // Both regression sources share one dictionary, and Add throws if a name from this
                // source already came from the unary source.
                IEnumerable<IGrouping<string, IRegression>> groups = fctx.All.GroupBy(r => r.Name);
                foreach (var group in groups.Select(g => g))
                {
                    _regressions.Add(group.Key, group.OrderBy(reg => reg.InputName).ToArray());
                }
            }

            #endregion

            Debug.WriteLine("- instantiating IFsHistSeries");
            // These two contexts stay open for the life of the object and serve every historical
            // series lookup.
            this.dbHistSeries = new IFsHistSeriesContext();
            Debug.WriteLine("- instantiating IFsHistSeriesDyad");
            this.dbHistSeriesDyad = new IFsHistSeriesDyadicContext();

            // Deferred so that DefaultAggregator and PutAggregator can still be called after
            // construction; the first read of Components or call to GetAggregator builds the
            // provider and locks them.
            _components = new Lazy<IServiceProvider>(() =>
            {
                Debug.WriteLine("- instantiating components");
                var services = new ServiceCollection();
                // AddSingleton with a Type registers that type as its own implementation, so
                // GetService with the same type resolves it.
                services.AddSingleton(this.DefaultAggregator);
                foreach (var aggregator in _aggregators.Values)
                {
                    if (!services.Contains(ServiceDescriptor.Singleton<Type>(aggregator)))
                        services.AddSingleton(aggregator);
                }
                return services.BuildServiceProvider();
            });
            Debug.Unindent();
            Debug.WriteLine("initialized rebuild context");
        }

        #region variable members

        public bool DevelopmentMode => _DevelopmentMode;
        /// <summary>
        /// Historic mode uses the history range and any other mode the forecast range; for example,
        /// history 1960 to 2019 and forecast 2019 to 2100 give FirstYear 1960 in Historic mode and
        /// 2019 otherwise.
        /// </summary>
        public short FirstYear => (HistoricMode) ? _first_year_history : _first_year_forecast;
        public short FirstYearHistory => _first_year_history;
        public short LastYear => (HistoricMode) ? _last_year_history : _last_year_forecast;
        public short BaseYear => _base_year;
        public string MigrationRateTbl => _sMigrationRateTbl;
        public string MigrantsTbl => _sMigrationTbl;
        public string ActiveBase => _ActiveBase;

        public short NCohorts => _NCohorts;
        public short LastCohortFert => _LastCohortFert;
        public short LastYearMigration => _LastYearMigration;
        public string SupplementalDataFile => _SupplementalDataFile;
        public string SupplementalHistoricDataFile => _SupplementalHistoricDataFile;
        public string PutDataFileDir => _PutDataFileDir;  // placeholder same as DataFileDir for now
        public string DataFileDir => _DataFileDir;
        public string ResFileSubDir => _ResFileSubDir;
        public string PutFdrvRun => _PutFdrvRun;
        public short NInfraIndexTradComp => _NInfraIndexTradComp;
        public short NInfraIndexICTComp => _NInfraIndexICTComp;
        public short NInfraIndTranComp => _NInfraIndTranComp;
        public short NInfraIndElecComp => _NInfraIndElecComp;
        public short NInfraIndWatSanComp => _NInfraIndWatSanComp;
        public short NInfraType => _NInfraType;
        public short NSec => _NSec;
        public short NSkill => _NSkill;
        public short NIOMatrices => _NIOMatrices;
        public short NumbCulReg => _NumbCulReg;
        public short MaxReg => _MaxReg;
        public short ConstantDollarsYear => _ConstantDollarsYear;
        public short NGender => _NGender;
        public short NPriGr => _NPriGr;

        #endregion

        // No variables method, because it has no sense from a programming perspective.

        #region variables members

        public ICollection<string> VariableNames => _variables.Keys;
        public IEnumerable<IVariable> Variables => _variables.Values;
        /// <summary>
        /// Throws KeyNotFoundException for an unknown name; GetHistSeries and Query both start
        /// here.
        /// </summary>
        public IVariable GetVariable(string name)
        {
            return _variables[name];
        }

        #endregion

        #region dimensions members

        public ICollection<int> DimensionIds => _dimensions.Keys;
        public IEnumerable<IDimension> Dimensions => _dimensions.Values;
        /// <summary>
        /// The index is a dimension id, as listed in a variable's Dimensions, not a position.
        /// </summary>
        public IDimension GetDimension(int index)
        {
            return _dimensions[index];
        }

        #endregion

        #region regressions members

        /// <summary>
        /// Flattens all groups lazily, each group in its InputName order.
        /// </summary>
        public IEnumerable<IRegression> Regressions
        {
            get
            {
                foreach (IReadOnlyList<IRegression> group in _regressions.Values)
                {
                    foreach (IRegression reg in group) yield return reg;
                }
            }
        }

        public ICollection<string> RegressionNames => _regressions.Keys;
        /// <summary>
        /// An unknown name gives an empty sequence rather than an exception.
        /// </summary>
        public IEnumerable<IRegression> GetRegression(string name)
        {
            if (_regressions.ContainsKey(name))
            {
                return _regressions[name];
            }
            else
            {
                return new IRegression[] { };
            }
        }

        public IEnumerable<IRegressionCoefficients> GetRegressionCoefficients(string name)
        {
            if (_regressions.ContainsKey(name))
            {
                return new IRegressionCoefficients[] { };
            }
            else
            {
                return new IRegressionCoefficients[] { };
            }
        }

        public IEnumerable<IPoint<double>> GetRegressionPoints(string name)
        {
            if (_regressions.ContainsKey(name))
            {
                return new IPoint<double>[] { };
            }
            else
            {
                return new IPoint<double>[] { };
            }
        }

        #endregion

        /// <summary>
        /// Builds a one-year dataframe for a variable in two passes. The first collects
        /// regionalized values for every bucket combination of the dimensions after time and
        /// region, keyed by year, region and bucket sequences. The second walks every combination
        /// of the dimensions after time, region included, prefixes FirstYear, and copies any
        /// matching value into the next cell in walk order; combinations with no observation leave
        /// their cell as allocated.
        /// </summary>
        public IQueryBuilder Query(string variableName) {
            IVariable variable = GetVariable(variableName);
            IReadOnlyList<IDimension> dimensions = variable.Dimensions.Select(d => GetDimension(d)).ToList();

            // Array keys need the content comparer; under the default reference comparison no
            // lookup below could match.
            Dictionary<short[], float?> secObs = new Dictionary<short[], float?>(ShortIntKeyComparer.DEFAULT_INSTANCE);
            foreach (IEnumerable<short> mesh in dimensions.Skip(2).MeshGrid(slim: true)) {
                // mesh.ToArray() is a short array, so this calls the sequence overload of
                // GetHistSeries; a repeated key would make Add throw.
                foreach (var kv in GetHistSeries(variable.Name, mesh.ToArray())) {
                    secObs.Add(kv.Key, kv.Value);
                }
            }

            // FirstYear is passed as both start and end, so only one year is allocated.
            Dataframe data = Dataframe.Allocate(variable, dimensions, FirstYear, FirstYear);
            int cell = 0;
            foreach (IEnumerable<short> mesh in dimensions.Skip(1).MeshGrid(slim: true)) {
                // For a variable over time, region and one more dimension, region 3 with bucket 2
                // gives the key FirstYear, 3, 2, the same layout regionalizeSeries builds.
                short[] keySeq = new short[] { FirstYear }.Concat(mesh).ToArray();
                float? val = null;
                if (secObs.TryGetValue(keySeq, out val)) {
                    data[cell] = val;
                }
                cell++;
            }

            IQueryBuilder qb = new DataframeQueryBuilder(data);
            return qb;
        }

        #region context members

        /// <summary>
        /// Mode alone switches the year range used by FirstYear and LastYear.
        /// </summary>
        public bool HistoricMode => (Mode == ContextMode.Historic);

        #endregion

        #region regionalization members

        public IDictionary<string, int> Regionalization => _regionalization;

        #endregion

        #region historical series search

        public IEnumerable<Int16> GetYears(string seriesName)
        {
            return dbHistSeries.GetYears(seriesName);
        }

        public IEnumerable<Int16> GetYearsDyad(string seriesName)
        {
            return dbHistSeriesDyad.GetYearsDyad(seriesName);
        }

        /// <summary>
        /// Reads one named field of the series for every key.
        /// </summary>
        public IDictionary<string, float?> GetSlice(string seriesName, string fieldName)
        {
            return dbHistSeries.SliceSeries(seriesName, fieldName)
                .ToDictionary(kv => kv.Key, kv => kv.Value);
        }

        /// <summary>
        /// The policy decides what a null value for the given year becomes.
        /// </summary>
        public IDictionary<string, float?> GetSlice(string seriesName, Int16 year,
            CoalescePolicy coalesce = CoalescePolicy.Null)
        {
            IEnumerable<KeyValuePair<string, float?>> items = dbHistSeries.SliceSeries(seriesName, year.ToString());

            switch (coalesce)
            {
                case CoalescePolicy.Zero:
                    // Nulls become 0; every key is kept.
                    return items.Select(s => new KeyValuePair<string, float?>(s.Key, (s.Value != null) ? s.Value : 0f))
                        .ToDictionary(d => d.Key, d => d.Value);

                case CoalescePolicy.Earliest:
                    // Inner join with the series' Earliest field: a null takes that value, and a
                    // key absent from the Earliest slice is dropped from the result.
                    return items.Join(dbHistSeries.SliceSeries(seriesName, "Earliest"),
                        s => s.Key, c => c.Key,
                        (s, c) => new KeyValuePair<string, float?>(s.Key, (s.Value) ?? c.Value))
                    .ToDictionary(d => d.Key, d => d.Value);

                case CoalescePolicy.MostRecent:
                    // Same as Earliest but filling from the MostRecent field, with the same
                    // dropping of unmatched keys.
                    return items.Join(dbHistSeries.SliceSeries(seriesName, "MostRecent"),
                        s => s.Key, c => c.Key,
                        (s, c) => new KeyValuePair<string, float?>(s.Key, (s.Value) ?? c.Value))
                    .ToDictionary(kv => kv.Key, kv => kv.Value);

                case CoalescePolicy.Omit:
                    // Keys with a null value are left out.
                    return items.Where(s => s.Value != null).ToDictionary(kv => kv.Key, kv => kv.Value);

                // The year list is the requested year followed by each later year of the series in
                // ascending order, and the first non-null value wins; for year 2000 with later
                // years 2005 and 2010 and values null, 3, 4 the result is 3, and a key null in all
                // of them stays null. The requested year goes first even when GetYears does not
                // list it.
                case CoalescePolicy.Auto:
                    // A null takes the value of the first later year that has one.
                    var years = dbHistSeries.GetYears(seriesName).Where(y => y > year).OrderBy(y => y)
                        .Select(y => y.ToString()).Prepend(year.ToString()).ToArray();
                    return dbHistSeries.DiceSeries(seriesName, years)
                        .ToDictionary(kv => kv.Key, kv => kv.Value.FirstOrDefault(v => v != null));

                // No coalescing; values are passed through unchanged.
                case CoalescePolicy.Null:
                default:
                    return items.ToDictionary(kv => kv.Key, kv => kv.Value);
            }
        }

        public IDictionary<string, float?> GetSliceDyad(string seriesName, string fieldName)
        {
            return dbHistSeriesDyad.SliceSeries(seriesName, fieldName)
                .ToDictionary(kv => kv.Key, kv => kv.Value);
        }

        /// <summary>
        /// Works like the single-country GetSlice, but Omit and Auto are not handled here and fall
        /// through to the default, which returns values unchanged.
        /// </summary>
        public IDictionary<string, float?> GetSliceDyad(string seriesName, Int16 year,
            CoalescePolicy coalesce = CoalescePolicy.Null)
        {
            IEnumerable<KeyValuePair<string, float?>> items = dbHistSeriesDyad.SliceSeries(seriesName, year.ToString());

            switch (coalesce)
            {
                case CoalescePolicy.Zero:
                    return items.Select(s => new KeyValuePair<string, float?>(s.Key, (s.Value != null) ? s.Value : 0f))
                        .ToDictionary(d => d.Key, d => d.Value);

                case CoalescePolicy.Earliest:
                    return items.Join(dbHistSeriesDyad.SliceSeries(seriesName, "Earliest"),
                        s => s.Key, c => c.Key,
                        (s, c) => new KeyValuePair<string, float?>(s.Key, (s.Value) ?? c.Value))
                    .ToDictionary(d => d.Key, d => d.Value);

                case CoalescePolicy.MostRecent:
                    return items.Join(dbHistSeriesDyad.SliceSeries(seriesName, "MostRecent"),
                        s => s.Key, c => c.Key,
                        (s, c) => new KeyValuePair<string, float?>(s.Key, (s.Value) ?? c.Value))
                    .ToDictionary(kv => kv.Key, kv => kv.Value);

                case CoalescePolicy.Null:
                default:
                    return items.ToDictionary(kv => kv.Key, kv => kv.Value);
            }
        }

        /// <summary>
        /// Years become field names through ToString, so year 2005 is read as field "2005".
        /// </summary>
        public IDictionary<string, float?[]> GetDice(string seriesName, params short[] years)
        {
            return dbHistSeries.DiceSeries(seriesName, years.Select(y => y.ToString()).ToArray())
                .ToDictionary(kv => kv.Key, kv => kv.Value);
        }

        public IDictionary<string, float?[]> GetDiceDyad(string seriesName, params short[] years)
        {
            return dbHistSeriesDyad.DiceSeries(seriesName, years.Select(y => y.ToString()).ToArray())
                .ToDictionary(kv => kv.Key, kv => kv.Value);
        }

        #endregion

        /// <summary>
        /// Setting the same mode does nothing; a new mode rebuilds the time dimension so its
        /// buckets match the new FirstYear to LastYear range, which Query and regionalizeSeries
        /// also read.
        /// </summary>
        public ContextMode Mode {
            get => _mode;
            set {
                if (_mode == value) return;

                Debug.WriteLine($"- setting context mode: {value}");
                _mode = value;
                _dimensions[DataExtensions.DIM_TIME] = getTimeDimension();
            }
        }

        /// <summary>
        /// Constructs the time dimension.
        /// </summary>
        private IDimension getTimeDimension() {
            // One bucket per year from FirstYear to LastYear inclusive, keyed by year and labelled
            // with its string form; 2019 to 2021 gives three buckets, and a first year after the
            // last gives none.
            var timeDimension = new DimensionBind();
            timeDimension.Id = DataExtensions.DIM_TIME;
            timeDimension.Name = DataExtensions.DIM_TIME_NAME;
            timeDimension.Buckets = new SortedList<short, string>();
            for (short year = this.FirstYear; year <= this.LastYear; year++)
            {
                timeDimension.Buckets.Add(year, Convert.ToString(year));
            }
            return timeDimension;
        }

        #region building

        /// <summary>
        /// Resolves bucket names to sequences and builds the series name by appending each name
        /// after an underscore: variable X over time, region and a dimension whose bucket "A" has
        /// sequence 4 gives series "X_A" and sequence 4. The variable's dimensions must start with
        /// ids 0 and 1 and have exactly one more entry per selected bucket.
        /// </summary>
        public IDictionary<short[], float?> GetHistSeries(string variableName
            , params string[] selectedBuckets) {
            IReadOnlyList<int> tuple = GetVariable(variableName).Dimensions;
            // Checked first, so a count mismatch reports ArgumentOutOfRangeException even when the
            // leading dimensions are also wrong.
            if (tuple.Count != selectedBuckets.Length + 2) throw new ArgumentOutOfRangeException("selectedBuckets",
                "Selected buckets are incompatible with variable structure.");
            if (tuple.Count < 1 || tuple[0] != 0) throw new NotSupportedException("The first dimension is not time.");
            if (tuple.Count < 2 || tuple[1] != 1) throw new NotSupportedException("The second dimension is not region.");
            List<short> selectedSequences = new List<short>();

            string seriesName = variableName;
            if (selectedBuckets.Length > 0) {
                int dim = 2;
                foreach (string selected in selectedBuckets) {
                    seriesName += "_" + selected;
                    IDimension selected_dim = GetDimension(tuple[dim++]);
                    // Inverts the bucket list to look up a name; ToDictionary throws if two
                    // buckets in the dimension share a name.
                    Dictionary<string, short> index = selected_dim.Buckets.ToDictionary(kv => kv.Value, kv => kv.Key);
                    short seq;
                    if (!index.TryGetValue(selected, out seq)) {
                        throw new ArgumentException("Invalid bucket name " + selected + ".");
                    }

                    selectedSequences.Add(seq);
                }
            }
            return regionalizeSeries(variableName, seriesName, selectedSequences.ToArray());
        }
        /// <summary>
        /// Same checks as the name overload, but here the sequences are given and their bucket
        /// names are looked up to build the series name; an unknown sequence throws
        /// ArgumentException.
        /// </summary>
        public IDictionary<short[], float?> GetHistSeries(string variableName
            , short[] selectedBuckets) {
            IReadOnlyList<int> tuple = GetVariable(variableName).Dimensions;
            if (tuple.Count != selectedBuckets.Length + 2) throw new ArgumentOutOfRangeException("selectedBuckets",
                "Selected buckets are incompatible with variable structure.");
            if (tuple.Count < 1 || tuple[0] != 0) throw new NotSupportedException("The first dimension is not time.");
            if (tuple.Count < 2 || tuple[1] != 1) throw new NotSupportedException("The second dimension is not region.");

            string seriesName = variableName;
            if (selectedBuckets.Length > 0) {
                int dim = 2;
                foreach (short selected in selectedBuckets)
                {
                    IDimension dimension = GetDimension(tuple[dim++]);
                    string sq;
                    if (!dimension.Buckets.TryGetValue(selected, out sq)) {
                        throw new ArgumentException($"Invalid bucket sequence {selected}.");
                    }

                    seriesName += "_" + sq;
                }
            }
            // The given sequences go straight into the result keys.
            return regionalizeSeries(variableName, seriesName, selectedBuckets);
        }

        /// <summary>
        /// Passes the series to the variable's aggregator, which yields values keyed by region,
        /// then rekeys each one as FirstYear, region and the selected sequences.
        /// </summary>
        private IDictionary<short[], float?> regionalizeSeries(string variableName,
            string seriesName, short[] selectedSeqs) {
            // region is the second dimension of variable; region and year are the dimensions of a slice.
            var seriesRegionalized = GetAggregator(variableName).Regionalize(seriesName, this);
            // The key comparer lets callers look up by array contents; region keys are cast to
            // short, so they must fit its range.
            var friendly = seriesRegionalized.ToDictionary(e => new short[] { FirstYear, (short)e.Key }.Concat(selectedSeqs).ToArray(), e => e.Value, ShortIntKeyComparer.DEFAULT_INSTANCE);
            return friendly;
        }

        #endregion

        #region facade members

        /// <summary>
        /// Converts each value with ConvertValue, so T must be a type Convert.ChangeType can
        /// produce from a float, or its nullable form.
        /// </summary>
        public IDictionary<string, T> GetSlice<T>(string seriesName, string fieldName)
        {
            return GetSlice(seriesName, fieldName).ToDictionary(kv => kv.Key, kv => ConvertValue<T>(kv.Value));
        }

        public IDictionary<string, T> GetSlice<T>(string seriesName, Int16 year, CoalescePolicy coalesce = CoalescePolicy.Null)
        {
            return GetSlice(seriesName, year, coalesce).ToDictionary(kv => kv.Key, kv => ConvertValue<T>(kv.Value));
        }

        /// <summary>
        /// A null value becomes the default of T, which is null for a nullable T.
        /// </summary>
        private static T ConvertValue<T>(float? value)
        {
            if (value == null) return default(T);
            // Convert.ChangeType rounds when narrowing, so 2.6 as int gives 3; unwrapping Nullable
            // first lets int? work.
            return (T)Convert.ChangeType(value.Value, Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T));
        }

        /// <summary>
        /// The context serves as its own exchange.
        /// </summary>
        public IExchange Exchange => this;

        public NLog.Logger Logger { get; } = NLog.LogManager.GetCurrentClassLogger();

        private IFsContext _connection;
        /// <summary>
        /// Created on first read and kept for the object's life; Dispose releases it only if it was
        /// created.
        /// </summary>
        public Microsoft.EntityFrameworkCore.DbContext Connection => _connection ??= new IFsContext();

        public bool RebuildGlobal { get; set; }

        #endregion

        public void Dispose()
        {
            Debug.WriteLine("disposing rebuild context");
            _connection?.Dispose();
            Debug.WriteLine("disposed rebuild context");
        }
    }
}
