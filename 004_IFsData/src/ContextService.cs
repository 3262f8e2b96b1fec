/*
 * Hands out new rebuild and forecast contexts built from the caller's arguments, and holds static
 * tables that map each CoalescePolicy to an aggregator type for ordinal (NOP), additive (SUM) and
 * averaging (AVG) dimension buckets. The tables store types, not instances, so callers create
 * aggregators from them; NULL_ESTIMATOR serves as the estimator for an empty regression list.
 */
using System.Data.Common;
using System.Linq.Expressions;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.ChangeTracking;

namespace IFs.Data
{
    public class ContextService : IContextService
    {
        #region Model factories
        /// <summary>
        /// Each call returns a fresh RebuildContext; nothing is cached or shared between calls.
        /// </summary>
        public IRebuildContext ForRebuild(ContextMode mode)
        {
            return new RebuildContext(mode);
        }
        /// <summary>
        /// Passes the working context and the horizon, session and message flag through unchanged
        /// to a new ForecastContext.
        /// </summary>
        public IForecastContext ForForecast(IContext working, short Horizon, short Session, bool ShowMsg, ContextMode mode)
        {
            return new ForecastContext(working, Horizon, Session, ShowMsg, mode);
        }
        #endregion

        #region Aggregator factories
        /* Ordinal builders for dimension buckets */
        public static readonly IReadOnlyDictionary<CoalescePolicy, Type> NOP = new Dictionary<CoalescePolicy, Type>() {
            { CoalescePolicy.Null, typeof(NullNopAggregator) },
            { CoalescePolicy.Zero, typeof(ZeroNopAggregator) },
            { CoalescePolicy.Earliest, typeof(EarliestNopAggregator) },
            { CoalescePolicy.MostRecent, typeof(MostRecentNopAggregator) },
        };

        /* Additive builders for dimension buckets */
        public static readonly IReadOnlyDictionary<CoalescePolicy, Type> SUM = new Dictionary<CoalescePolicy, Type>() {
            { CoalescePolicy.Null, typeof(NullSumAggregator) },
            { CoalescePolicy.Zero, typeof(ZeroSumAggregator) },
            { CoalescePolicy.Earliest, typeof(EarliestSumAggregator) },
            { CoalescePolicy.MostRecent, typeof(MostRecentSumAggregator) },
        };

        /* Averaging builders for dimension buckets */
        public static readonly IReadOnlyDictionary<CoalescePolicy, Type> AVG = new Dictionary<CoalescePolicy, Type>() {
            { CoalescePolicy.Null, typeof(NullAvgAggregator) },
            { CoalescePolicy.Zero, typeof(ZeroAvgAggregator) },
            { CoalescePolicy.Earliest, typeof(EarliestAvgAggregator) },
            { CoalescePolicy.MostRecent, typeof(MostRecentAvgAggregator) },
        };
        #endregion

        #region Miscellaneous
        /// <summary>
        /// Ignores its input and yields the default result for every key;
        /// EstimateExtensions.ToEstimator returns it when given no regressions.
        /// </summary>
        public readonly static SeriesEstimator NULL_ESTIMATOR = s => default;
        #endregion

        /// <summary>
        /// Holds no resources; being virtual, subclasses can override it to release their own.
        /// </summary>
        public virtual void Dispose()
        {

        }
    }
}
