using System.Collections;

namespace IFs.Data
{
    /// <summary>
    /// Matches rows whose bucket is in the set. The set removes duplicates, and an empty set
    /// matches no rows.
    /// </summary>
    public class ElementOfFilter : QueryFilter
    {
        /// <summary>The buckets to which this filter applies</summary> 
        private readonly HashSet<short> _operands;

        /// <inheritdoc/>
        public override IEnumerable<short> Operands { get => _operands; }

        /// <inheritdoc/>
        public override Func<short, bool> Matcher => (short v) => _operands.Contains(v);

        /// <summary>
        ///     Constructs a new instance of <see cref="ElementOfFilter"/> representing
        ///     a test that one dimensional value is a member of a set of values.
        /// </summary>
        /// <param name="dimension">
        ///     Dimension to which the filter applies
        /// </param>
        /// <param name="operands">
        ///     Dimension level keys against which to match
        /// </param>
        public ElementOfFilter(IDimension dimension, params short[] operands) : base(FilterType.ElementOf, dimension)
        {
            // Copying into a new set means later changes to the caller's array do not affect the
            // filter.
            this._operands = new HashSet<short>(operands);
        }
    }
}
