using System;
using System.Collections.Generic;
using System.Linq;

namespace IFs.Data
{
    /// <summary>
    /// 
    /// Cooalescing Aggregators:
    /// - Sum
    /// - Average (arithmetic mean)
    /// - De-normalized Average (weighted average)
    /// 
    /// </summary>

    /// <summary>
    /// 
    /// Base class for Coalescing Aggregators
    /// 
    /// </summary>
    public abstract class CoalescingAggregator : IAggregator
    {

        /// <summary>
        /// 
        /// Instance property for nodal coalescing policy.
        /// 
        /// </summary>
        public abstract CoalescePolicy Policy { get; }

        /// <summary>
        /// 
        /// Distribute the nodal value to the corresponding region.
        /// 
        /// </summary>
        /// <param name="seriesName">Variable name</param>
        /// <param name="cntx">Rebuilding context facade</param>
        /// <returns>Assigned values for regions</returns>
        public abstract IEnumerable<KeyValuePair<int, float?>> Regionalize(string seriesName, IRebuildFacade cntx);

        /// <summary>
        /// 
        /// Normalize the retrieved value.
        /// The function assigns the estimated value if the retrieved value is missing
        /// and returns a record.
        /// The regionalization of the normalized record will control the quality of
        /// regionalization.
        /// 
        /// Public in order to be reused by WeightedAverage
        /// 
        /// </summary>
        /// <param name="seriesName">Variable name</param>
        /// <param name="cntx">Rebuilding context facade</param>
        /// <returns>Normalized records</returns>
        public virtual IDictionary<string, float?> Normalize(string seriesName, IRebuildFacade cntx)
        {
            // The estimator is fetched once per call and reused for every missing key in the
            // slice, instead of being looked up per node.
            var Estimate = cntx.GetEstimator(seriesName);
            // Only the first year is read. The policy decides how gaps in that year are coalesced
            // before the estimator runs. Keys not in the regionalization map are dropped later by
            // the join.
            return cntx.GetSlice(seriesName, cntx.FirstYear, this.Policy)
                    .ToDictionary(
                        s => s.Key,
                        s => s.Value == null ? Estimate(s.Key) : s.Value
                    );
        } // Normalize()

    } // class CoalescingAggregator

    /// <summary>
    /// 
    /// Base class of Coalescing Aggregator that assigns a nodal value to its 
    /// corresponding region, which contains the node and assumes the role of 'observer'.
    /// 
    /// </summary>
    public abstract class NopAggregator : CoalescingAggregator
    {
        /// <summary>
        /// 
        /// Distribute the nodal value to the corresponding region.
        /// 
        /// </summary>
        /// <param name="seriesName">Variable name</param>
        /// <param name="cntx">Rebuilding context facade</param>
        /// <returns>Assigned values for regions</returns>
        public override IEnumerable<KeyValuePair<int, float?>> Regionalize(string seriesName, IRebuildFacade cntx)
        {
            // Single() throws if a region holds more than one node, and also if a node appears
            // twice in the regionalization. So this aggregator needs a one-to-one node-to-region
            // mapping.
            return Normalize(seriesName, cntx).Join(cntx.Regionalization,
                s => s.Key, r => r.Key,
                (s, r) => new { s, r }
            ).GroupBy(a => a.r.Value,
                a => a.s.Value
            ).ToDictionary(grp => grp.Key, grp => grp.Single());
        } // Regionalize

    } // class NopAggregator

    /// <summary>
    /// 
    /// Base class of Coalescing Aggregator that computes the summation in 
    /// each region as an assigned regional value
    /// 
    /// </summary>
    public abstract class SumAggregator : CoalescingAggregator
    {

        /// <summary>
        /// 
        /// Distribute the nodal value to the corresponding region.
        /// 
        /// </summary>
        /// <param name="seriesName">Variable name</param>
        /// <param name="cntx">Rebuilding context facade</param>
        /// <returns>Assigned values for regions</returns>
        public override IEnumerable<KeyValuePair<int, float?>> Regionalize(string seriesName, IRebuildFacade cntx)
        {
            // Nullable Sum skips nulls, so a region whose nodes are all null sums to 0, not null.
            // With values 2, null and 3 the total is 5.
            return Normalize(seriesName, cntx).Join(cntx.Regionalization,
                s => s.Key, r => r.Key,
                (s, r) => new { s, r }
            ).GroupBy(a => a.r.Value,
                a => a.s.Value
            ).ToDictionary(grp => grp.Key, grp => grp.Sum());
        } // Regionalize

    }// class SumAggregator

    /// <summary>
    /// 
    /// Base class of Coalescing Aggregator that computes the arithmetic mean in 
    /// each region as an assigned regional value
    /// 
    /// </summary>
    public abstract class AvgAggregator : CoalescingAggregator
    {

        /// <summary>
        /// 
        /// Distribute the nodal value to the corresponding region.
        /// 
        /// </summary>
        /// <param name="seriesName">Variable name</param>
        /// <param name="cntx">Rebuilding context facade</param>
        /// <returns>Assigned values for regions</returns>
        public override IEnumerable<KeyValuePair<int, float?>> Regionalize(string seriesName, IRebuildFacade cntx)
        {
            // Nullable Average skips nulls in both the total and the count. Values 2, null and 4
            // give 3, not 2. A region of only nulls averages to null.
            return Normalize(seriesName, cntx).Join(cntx.Regionalization,
                s => s.Key, r => r.Key,
                (s, r) => new { s, r }
            ).GroupBy(a => a.r.Value,
                a => a.s.Value
            ).ToDictionary(grp => grp.Key, grp => grp.Average());
        } // Regionalize

    }// class AvgAggregator

    // - NULL coalescing classes
    internal class NullNopAggregator : NopAggregator
    {
        /// <summary>
        /// Null policy: gaps stay null unless the estimator fills them, and the Nop mapping then
        /// passes the single value through.
        /// </summary>
        public override CoalescePolicy Policy { get => CoalescePolicy.Null; }

    } // class NullNopAggregator : NopAggregator

    /// <summary>
    /// Same Nop mapping as above; only the coalescing policy passed to GetSlice differs.
    /// </summary>
    internal class ZeroNopAggregator : NopAggregator
    {
        public override CoalescePolicy Policy { get => CoalescePolicy.Zero; }

    } // class ZeroNopAggregator : NopAggregator

    /// <summary>
    /// The mapping is the same; only the policy that fills gaps from the most recent year differs.
    /// </summary>
    internal class MostRecentNopAggregator : NopAggregator
    {
        public override CoalescePolicy Policy { get => CoalescePolicy.MostRecent; }

    } // class MostRecentNopAggregator : NopAggregator

    /// <summary>
    /// The mapping is the same; only the policy that fills gaps from the earliest year differs.
    /// </summary>
    internal class EarliestNopAggregator : NopAggregator
    {
        public override CoalescePolicy Policy { get => CoalescePolicy.Earliest; }

    } // class EarliestNopAggregator : NopAggregator

    /// <summary>
    /// A Null policy with summing: a null that the estimator leaves unfilled adds nothing to the
    /// regional total.
    /// </summary>
    internal class NullSumAggregator : SumAggregator
    {
        public override CoalescePolicy Policy { get => CoalescePolicy.Null; }

    } // class NullSumAggregator : SumAggregator

    /// <summary>
    /// The mapping is the same; only the Zero coalescing policy differs.
    /// </summary>
    internal class ZeroSumAggregator : SumAggregator
    {
        public override CoalescePolicy Policy { get => CoalescePolicy.Zero; }

    } // class ZeroSumAggregator : SumAggregator

    /// <summary>
    /// The mapping is the same; only the MostRecent coalescing policy differs.
    /// </summary>
    internal class MostRecentSumAggregator : SumAggregator
    {
        public override CoalescePolicy Policy { get => CoalescePolicy.MostRecent; }

    } // class MostRecentSumAggregator : SumAggregator

    /// <summary>
    /// The mapping is the same; only the Earliest coalescing policy differs.
    /// </summary>
    internal class EarliestSumAggregator : SumAggregator
    {
        public override CoalescePolicy Policy { get => CoalescePolicy.Earliest; }

    } // class EarliestSumAggregator : SumAggregator

    /// <summary>
    /// A Null policy with averaging: an unfilled null is left out of the divisor, so the mean
    /// covers only known values.
    /// </summary>
    internal class NullAvgAggregator : AvgAggregator
    {
        public override CoalescePolicy Policy { get => CoalescePolicy.Null; }

    } // class NullAvgAggregator : AvgAggregator

    /// <summary>
    /// The mapping is the same; only the Zero coalescing policy differs.
    /// </summary>
    internal class ZeroAvgAggregator : AvgAggregator
    {
        public override CoalescePolicy Policy { get => CoalescePolicy.Zero; }

    } // class ZeroAvgAggregator : AvgAggregator

    /// <summary>
    /// The mapping is the same; only the MostRecent coalescing policy differs.
    /// </summary>
    internal class MostRecentAvgAggregator : AvgAggregator
    {
        public override CoalescePolicy Policy { get => CoalescePolicy.MostRecent; }

    } // class MostRecentAvgAggregator : AvgAggregator

    /// <summary>
    /// The mapping is the same; only the Earliest coalescing policy differs.
    /// </summary>
    internal class EarliestAvgAggregator : AvgAggregator
    {
        public override CoalescePolicy Policy { get => CoalescePolicy.Earliest; }

    } // class EarliestAvgAggregator : AvgAggregator

}
