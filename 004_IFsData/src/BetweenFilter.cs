using System.Collections;

namespace IFs.Data
{
    /// <summary>
    /// Inclusive range on the bucket key. During merging it is expanded to the dimension's buckets
    /// that fall inside the range, while row selection compares key values directly. Create only
    /// builds it when lbound is less than ubound.
    /// </summary>
    public class BetweenFilter : QueryFilter
    {
        /// <summary>The inclusive lower bucket to which this filter applies</summary> 
        private readonly short _lbound;

        /// <summary>The inclusive upper bucket to which this filter applies</summary> 
        private readonly short _ubound;

        /// <inheritdoc/>
        public override IEnumerable<short> Operands { get { yield return _lbound; yield return _ubound; } }

        /// <inheritdoc/>
        public override Func<short, bool> Matcher => (short v) => v >= _lbound && v <= _ubound;

        /// <summary>
        ///     Constructs a new instance of <see cref="BetweenFilter"/> representing
        ///     a test that one dimensional value is a member of some inclusive range.
        /// </summary>
        /// <param name="dimension">
        ///     Dimension to which the filter applies
        /// </param>
        /// <param name="lbound">
        ///     Inclusive lower dimension level key of the range
        /// </param>
        /// <param name="ubound">
        ///     Inclusive upper dimension level key of the range
        /// </param>
        public BetweenFilter(IDimension dimension, short lbound, short ubound) : base(FilterType.Between, dimension)
        {
            this._lbound = lbound;
            this._ubound = ubound;
        }
    }
}
