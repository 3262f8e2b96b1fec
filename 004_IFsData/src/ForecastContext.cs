/*
 * Builds the context for one forecast run from a working context, fixed sizes and settings read
 * from an init database context, and a session id. It then serves those values, year bounds and
 * directory paths, and passes variable, dimension and regression lookups straight to the working
 * context. Historical data comes through two history contexts that are opened in the constructor
 * and kept in fields for the slice and dice calls. The year cap is applied once in the
 * constructor, using the mode passed in, while HistoricMode and BaseYear read the current Mode
 * each time they are used.
 */
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace IFs.Data
{
    /// <summary>
    /// Apart from _mode, every field is readonly and set only in the constructor, so a changed init
    /// database needs a new instance to take effect.
    /// </summary>
    internal class ForecastContext : IForecastContext
    {
        private ContextMode _mode;

        #region constants
        private readonly short _SessionId;
        private readonly short _NCohorts;
        private readonly short _NSec;
        private readonly short _LastCohortFert;
        private readonly IContext _working;
        private readonly short _LastYear;

        private readonly bool _ShowMsg;
        private readonly short _NAges;
        private readonly short _NGender;
        private readonly short _NPriGr;
        private readonly short _NIOMatrices;
        private readonly short _NGovExp;
        private readonly short _NSkill;
        private readonly short _NHHTypes;
        private readonly short _NWBTar;
        private readonly string _StartDirec;
        private readonly string _FDRV;
        private readonly string _ResFileSubDir;
        private readonly string _PutFdrvRun;
        private readonly bool _DevelopmentMode;
        private readonly bool _MultiThreading;
        private readonly short _FirstYearForecast;
        private readonly short _FirstYearHistory;
        private readonly short _LastYearForecast;
        private readonly short _LastYearHistory;
        private readonly short _ConstantDollarYears;
        private readonly short _WVSCohorts;

        private readonly short _NInfraIndexICTComp;
        private readonly short _NInfraType;
        private readonly short _NInfraIndexTradComp;
        private readonly short _NInfraIndTranComp;
        private readonly short _NInfraIndElecComp;
        private readonly short _NInfraIndWatSanComp;
        private readonly short _NInfraIndexComp;
        private readonly short _NLocation;
        private readonly short _NET;
        private readonly short _NEP;
        private readonly short _NER;
        private readonly string _ActiveBase;
        private readonly string _ScenarioFileDir;
        private readonly string _DataFileDir;
        #endregion

        #region initialization
        /// <summary>
        /// Horizon becomes the last year of the run, lowered later in this constructor if it passes
        /// the cap for the chosen mode; SessionId below zero means no session subfolder.
        /// </summary>
        public ForecastContext(IContext working, short Horizon, short SessionId, bool ShowMs, ContextMode mode = ContextMode.Future)
        {
            Debug.WriteLine("initializing forecast context");

            // The indent happens inside the try so that the finally block undoes it even when an
            // init, IFs or history context throws part way through.
            try
            {
                Debug.Indent();

                _working = working;
                _mode = mode;
                _LastYear = Horizon;
                _ShowMsg = ShowMs;
                _SessionId = SessionId;

                Debug.WriteLine("- fetching init parameters from IFsInit");
                // All init values are read in this one block, and the init context is disposed
                // when the block ends; later code uses only the copied fields.
                using (var initContext = new IFsInitContext())
                {
                    _NCohorts = initContext.NCohorts;
                    _LastCohortFert = initContext.LastCohortFert;
                    _NSec = initContext.NSec;
                    _NAges = initContext.NAges;
                    _NGender = initContext.NGender;
                    _NPriGr = initContext.NPriGr;
                    _NIOMatrices = initContext.NIOMatrices;
                    _NGovExp = initContext.NGovExp;
                    _NSkill = initContext.NSkill;
                    _NHHTypes = initContext.NHHTypes;
                    _NWBTar = initContext.NWBTar;
                    _ResFileSubDir = initContext.ResFileSubDir;

                    // for running outside of Interface (debugging)
                    _StartDirec = AppDomain.CurrentDomain.BaseDirectory.Replace(@"Code.Ifs-Translation\bin\Debug\net471\", "");
                    _StartDirec = _StartDirec.Replace(@"net471\", "");
                    _StartDirec = _StartDirec.Replace(@"Code.Ifs-Translation\bin\Debug\net8\", "");
                    _StartDirec = _StartDirec.Replace(@"net8\", "");
                    _StartDirec = _StartDirec.Replace("net8/", "");

                    // The scenario, data and result directories are all built from _FDRV by plain
                    // string concatenation, which adds no separator, so each subdirectory value
                    // has to fit directly onto the cleaned base directory.
                    _FDRV = _StartDirec;
                    _DevelopmentMode = initContext.DevelopmentMode;
                    _FirstYearForecast = initContext.FirstYearForecast;
                    _FirstYearHistory = initContext.FirstYearHistory;
                    _LastYearForecast = initContext.LastYearForecast;
                    _LastYearHistory = initContext.LastYearHistory;
                    _MultiThreading = initContext.MultiThreading;
                    _ConstantDollarYears = initContext.ConstantDollarsYear;

                    // caps the forecast mode respected years
                    if (HistoricMode && _LastYear > _LastYearHistory) _LastYear = LastYearHistory;
                    // This test reads HistoricMode, so it depends on _mode being set above, and it
                    // compares against the year bounds copied a few lines earlier. For example, a
                    // Horizon of 2100 with a forecast limit of 2050 gives 2050, while a Horizon of
                    // 2030 is kept; the code sets no lower bound.
                    if (!HistoricMode && _LastYear > _LastYearForecast) _LastYear = LastYearForecast;

                    _WVSCohorts = initContext.WVSCohorts;
                    _NInfraIndexICTComp = initContext.NInfraIndexICTComp;
                    _NInfraType = initContext.NInfraType;
                    _ActiveBase = initContext.ActiveBase;
                    // The scenario directory is built here without the session part, which is
                    // added below; the data directory never gets a session suffix.
                    _ScenarioFileDir = _FDRV + initContext.ScenarioFileSubDir;
                    _DataFileDir = _FDRV + initContext.DataFileSubDir;
                    _NInfraIndTranComp = initContext.NInfraIndTranComp;
                    _NInfraIndElecComp = initContext.NInfraIndElecComp;
                    _NInfraIndexTradComp = initContext.NInfraIndexTradComp;
                    _NInfraIndWatSanComp = initContext.NInfraIndWatSanComp;
                    _NInfraIndexComp = initContext.NInfraIndexComp;
                    _NLocation = initContext.NLocation;

                    _NET = initContext.NET;
                    _NER = initContext.NER;
                    _NEP = initContext.NEP;

                    // Any id of zero or more adds a session folder to both the result and scenario
                    // subdirectories, so id 0 gives "Session00/"; -1 and lower leave both paths
                    // unchanged.
                    if (_SessionId > -1)
                    {
                        _ResFileSubDir += "Session";
                        _ScenarioFileDir += "Session";

                        // Ids below 10 are zero-padded to two digits, so session 7 gives
                        // "Session07/" and session 12 gives "Session12/"; ids of 100 or more
                        // simply get three digits.
                        if (_SessionId < 10)
                        {
                            _ResFileSubDir += "0";
                            _ScenarioFileDir += "0";
                        }

                        _ResFileSubDir += _SessionId.ToString().Trim() + "/";
                        _ScenarioFileDir += _SessionId.ToString().Trim() + "/";
                    }

                    // This is built after the session suffix is added, so with session 7 the
                    // result path is _FDRV + ResFileSubDir + "Session07/".
                    _PutFdrvRun = _FDRV + _ResFileSubDir;

                }

                Debug.WriteLine("- fetching regionalization from IFs");
                using (var ifsContext = new IFsContext())
                {
                    // ToDictionary throws if a country name appears twice in RegionalizationFull,
                    // which reaches the caller, so no half-initialized object is returned.
                    _regionalization = ifsContext.RegionalizationFull.ToDictionary(e => e.CountryName, e => e.RegionId);
                    ifsContext.GetRegionDimension();
                }
                

                Debug.WriteLine("- instantiating IFsHistSeries");
                // The two history contexts are stored in fields and stay open after the
                // constructor returns, unlike the init and IFs contexts, which are disposed when
                // their using blocks end.
                dbHistSeries = new IFsHistSeriesContext();

                Debug.WriteLine("- instantiating IFsHistSeriesDyad");
                dbHistSeriesDyad = new IFsHistSeriesDyadicContext();
            }
            finally
            {
                Debug.Unindent();
                Debug.WriteLine("initialized forecast context");
            }
        }
        #endregion

        #region IFsContext-like
        /// <summary>
        /// FirstYear comes from the working context, but LastYear is the capped Horizon and not the
        /// working context's last year.
        /// </summary>
        public short FirstYear => _working.FirstYear;
        public short LastYear => _LastYear;
        public short FirstYearForecast => _FirstYearForecast;
        public short FirstYearHistory => _FirstYearHistory;
        public short LastYearForecast => _LastYearForecast;
        public short LastYearHistory => _LastYearHistory;
        public short ConstantDollarsYear => _ConstantDollarYears;
        /// <summary>
        /// In historic mode the base year is the working context's last year, and otherwise it is
        /// its first year; this follows any later change to Mode.
        /// </summary>
        public short BaseYear => HistoricMode ? _working.LastYear : _working.FirstYear;
        public bool HistoricMode => Mode == ContextMode.Historic;
        public short NCohorts => _NCohorts;
        public short NSec => _NSec;
        public short NGovExp => _NGovExp;
        public short NSkill => _NSkill;
        public short NWBTar => _NWBTar;
        public short LastCohortFert => _LastCohortFert;
        public bool ShowMsg => _ShowMsg;
        public short NAges => _NAges;
        public short NGender => _NGender;
        public short NPriGr => _NPriGr;
        public short NIOMatrices => _NIOMatrices;
        public short NHHTypes => _NHHTypes;
        public short WVSCohorts => _WVSCohorts;
        public short NInfraIndexICTComp => _NInfraIndexICTComp;
        public short NInfraType => _NInfraType;
        public short NInfraIndexTradComp => _NInfraIndexTradComp;
        public short NInfraIndTranComp => _NInfraIndTranComp;
        public short NInfraIndElecComp => _NInfraIndElecComp;
        public short NInfraIndWatSanComp => _NInfraIndWatSanComp;
        public short NInfraIndexComp => _NInfraIndexComp;
        public short NLocation => _NLocation;
        public short NET => _NET;
        public short NEP => _NEP;
        public short NER => _NER;
        public string PutFdrvRun => _PutFdrvRun;
        public bool DevelopmentMode => _DevelopmentMode;
        public bool MultiThreading => _MultiThreading;
        public string ActiveBase => _ActiveBase;
        public string ScenarioFileDir => _ScenarioFileDir;
        public string DataFileDir => _DataFileDir;

        #region IContext
        // passed through to the working context
        public IEnumerable<IVariable> Variables => _working.Variables;
        public ICollection<string> VariableNames => _working.VariableNames;
        public IVariable GetVariable(string name) => _working.GetVariable(name);
        public IEnumerable<IDimension> Dimensions => _working.Dimensions;
        public ICollection<int> DimensionIds => _working.DimensionIds;
        public IDimension GetDimension(int index) => _working.GetDimension(index);
        public IEnumerable<IRegression> Regressions => _working.Regressions;
        public IEnumerable<IRegression> GetRegression(string name) => _working.GetRegression(name);
        public ICollection<string> RegressionNames => _working.RegressionNames;
        public IEnumerable<IRegressionCoefficients> GetRegressionCoefficients( string name) => _working.GetRegressionCoefficients(name);
        public IEnumerable<IPoint<double>> GetRegressionPoints(string name) => _working.GetRegressionPoints(name);
        #endregion
        #endregion

        #region new IFs stuff
        private readonly IDictionary<string, int> _regionalization;

        /// <summary>
        /// The field is readonly only as a reference, so callers get the same dictionary instance
        /// and any changes they make are seen by every other user of this context.
        /// </summary>
        public IDictionary<string, int> Regionalization => _regionalization;

        private readonly IFsHistSeriesContext dbHistSeries;
        private readonly IFsHistSeriesDyadicContext dbHistSeriesDyad;
        #endregion

        /// <summary>
        /// The series is sliced by an arbitrary field name and copied into a new dictionary, so a
        /// key that appears twice in the slice makes ToDictionary throw.
        /// </summary>
        public IDictionary<string, float?> GetSlice(string seriesName, string fieldName)
        {
            var dd = dbHistSeries.SliceSeries(seriesName, fieldName).ToDictionary(kv => kv.Key, kv => kv.Value);
            return dd;
        }
        /// <summary>
        /// The year is turned into its string form and used as the field name, so year 2015 reads
        /// the field "2015".
        /// </summary>
        public IDictionary<string, float?> GetSlice(string seriesName, short year, CoalescePolicy coalesce = CoalescePolicy.Null)
        {
            var query_result = dbHistSeries.SliceSeries(seriesName, year.ToString());
            

            switch (coalesce)
            {
                // A missing value becomes 0, so a null turns into 0 and 3.5 stays 3.5.
                case CoalescePolicy.Zero:
                    return query_result.Select(s => new KeyValuePair<string, float?>(s.Key, s.Value ?? 0)).ToDictionary(
                        d => d.Key,
                        d => d.Value);
                
                // The inner join keeps only keys found in both the year slice and the "Earliest"
                // slice, so a key missing from "Earliest" is dropped rather than returned as null.
                // A present year value wins; otherwise the earliest value is used, and that value
                // may itself be null.
                case CoalescePolicy.Earliest:
                    return query_result.Join(dbHistSeries.SliceSeries(seriesName, "Earliest"), 
                        s => s.Key, 
                        c => c.Key, 
                        (s, c) => new KeyValuePair<string, float?>(s.Key, s.Value ?? c.Value)).ToDictionary(
                        d => d.Key,
                        d => d.Value);
                // This works like the Earliest case but falls back to the "MostRecent" field. For
                // example, null for the year and 4.2 in MostRecent gives 4.2, and a key absent
                // from MostRecent drops out.
                case CoalescePolicy.MostRecent:
                    return query_result.Join(dbHistSeries.SliceSeries(seriesName, "MostRecent"),
                        s => s.Key,
                        c => c.Key,
                        (s, c) => new KeyValuePair<string, float?>(s.Key, s.Value ?? c.Value)).ToDictionary(
                        kv => kv.Key,
                        kv => kv.Value);
                    
                // Null and any other policy value not listed above return the year's values
                // unchanged, nulls included.
                case CoalescePolicy.Null:
                default:
                    return query_result.ToDictionary(
                        kv => kv.Key,
                        kv => kv.Value);
            }    
        }
        public IEnumerable<short> GetYears(string seriesName)
        {
            return dbHistSeries.GetYears(seriesName);
        }
        /// <summary>
        /// Years for dyadic series come from the dyadic history context, not from the one GetYears
        /// uses.
        /// </summary>
        public IEnumerable<short> GetYearsDyad(string seriesName)
        {
            return dbHistSeriesDyad.GetYearsDyad(seriesName);
        }
        /// <summary>
        /// Each year is passed to the history context as its string form, and the result is copied
        /// into a new dictionary with one array per key.
        /// </summary>
        public IDictionary<string, Nullable<float>[]> GetDice(string seriesName, params short[] years)
        {
            return dbHistSeries.DiceSeries(seriesName, years.ToArray().Select(y => y.ToString()).ToArray()).ToDictionary(
                kv => kv.Key,
                kv => kv.Value);
        }
        /// <summary>
        /// This matches GetDice but reads from the dyadic history context.
        /// </summary>
        public IDictionary<string, Nullable<float>[]> GetDiceDyad(string seriesName, params short[] years)
        {
            return dbHistSeriesDyad.DiceSeries(seriesName, years.ToArray().Select(y => y.ToString()).ToArray()).ToDictionary(
                kv => kv.Key,
                kv => kv.Value);
            
        }
        #region Legacy
        // legacy
        public IQueryBuilder Query(string variableName) => _working.Query(variableName);

        


        #endregion
        #region Obsolete
        // this is a dataframe caching mechanism that may be implemented through the IFsContext class later - just stubbing it for now
        public void Store(string key, object value) => Debug.WriteLine($"caching dataframe {key}.");

        public T Fetch<T>(string key)
        {
            Debug.WriteLine($"fetching dataframe {key}.");

            throw new KeyNotFoundException($"Asset {key} is not found.");
        }

        public void Evict(string key) => Debug.WriteLine($"evicting dataframe {key}.");

        public void Dispose()
        {
            Debug.WriteLine($"disposing forecast context");
            Debug.WriteLine($"disposed forecast context");
        }
        #endregion

        #region IForecastFacade
        /// <summary>
        /// The setter logs and assigns only when the value actually changes. _LastYear is not
        /// recomputed, so a context built in Future mode with its year capped to the forecast limit
        /// keeps that cap after switching to Historic, while BaseYear does switch to the working
        /// context's last year.
        /// </summary>
        public ContextMode Mode { get => _mode; set { if (_mode != value) { Debug.WriteLine($"- setting context mode: {value}"); _mode = value; } } }
        /// <summary>
        /// Stage is fixed at Forecast for this class, whatever the Mode is.
        /// </summary>
        public ExecutionStage Stage => ExecutionStage.Forecast;
        #endregion
    }
}
