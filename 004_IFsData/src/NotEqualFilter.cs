using System.Collections;

namespace IFs.Data
{
    /// <summary>
    /// Matches every bucket except one. During merging it is expanded as all buckets minus the
    /// operand, so Operands must yield only the excluded key.
    /// </summary>
    public class NotEqualFilter : QueryFilter
    {
        /// <summary>The bucket to which this filter applies</summary> 
        private readonly short _operand;

        /// <inheritdoc/>
        public override IEnumerable<short> Operands { get { yield return _operand; } }

        /// <inheritdoc/>
        public override Func<short, bool> Matcher => (short v) => v != _operand;

        /// <summary>
        ///     Constructs a new instance of <see cref="NotEqualFilter"/> representing
        ///     a test that one dimensional value is not equal to some fixed value.
        /// </summary>
        /// <param name="dimension">
        ///     Dimension to which the filter applies
        /// </param>
        /// <param name="operand">
        ///     Dimension level key against which to match
        /// </param>
        public NotEqualFilter(IDimension dimension, short operand) : base(FilterType.NotEqual, dimension)
        {
            this._operand = operand;
        }
    }
}
