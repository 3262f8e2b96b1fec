using System;
using System.Collections.Generic;
using System.Linq;

namespace IFs.Data
{
    /// <summary>
    /// 
    /// Aggregator that assigns regional value where its corresponding node has an
    /// actual value, and weighted average value otherwise.
    /// 
    /// </summary>
    public abstract class WeightedAverageAggregator : CoalescingAggregator
    {
        /// <summary>
        /// 
        /// Nodal weights for a regionalized value.
        /// 
        /// </summary>
        public abstract IDictionary<string, float?> Weights { get; }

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
            // The property is read several times, so an implementation that builds a new
            // dictionary on every get pays for it on each read.
            if (Weights == null || Weights.Count() < 1)
            {
                throw new System.ArgumentNullException("Weights", "Weight of " + seriesName + " is empty or not specified.");
            }

            // Both joins are inner joins. A node with no region or no weight entry is dropped from
            // both the numerator and the denominator.
            var denormal = Normalize(seriesName, cntx).Join(cntx.Regionalization,
                    s => s.Key, r => r.Key,
                    (s, r) => new { s, r }
                ).Join(Weights,
                    a => a.s.Key, w => w.Key,
                    (a, w) => new { a, w }
                );

            var result = denormal.GroupBy(a => a.a.r.Value).Select(
                (Group) =>
                {
                    var key = Group.Key;
                    // A null value or weight makes that product null, and Sum skips it. Its weight
                    // is left out of the denominator as well.
                    var Weighted = Group.Sum(v => v.a.s.Value * v.w.Value);
                    var Weight = Group.Sum(v => v.a.s.Value.HasValue ? v.w.Value : null);

                    // With values 10 and 20 and weights 1 and 3, the result is (10+60)/4 = 17.5.
                    // Weights that total 0 give Infinity or NaN, not an exception.
                    return new { Key = key, WeightedAverage = Weighted / Weight };
                }
            ).ToDictionary(grp => grp.Key, grp => grp.WeightedAverage);

            return result;

        } // Regionalize

    } // class WeightedAverageAggregator

} // namespace IFs.Data
