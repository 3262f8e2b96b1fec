using System.Collections;

namespace IFs.Data
{
    /// <summary>
    /// Matches rows whose bucket equals one key. Operands yields only that key, which is what
    /// Conjunct and Disjunct use to expand it.
    /// </summary>
    public class EqualFilter : QueryFilter
    {
        /// <summary>The bucket to which this filter applies</summary> 
        private readonly short _operand;

        /// <inheritdoc/>
        public override IEnumerable<short> Operands { get { yield return _operand; } }

        /// <inheritdoc/>
        public override Func<short, bool> Matcher => (short v) => v == _operand;

        /// <summary>
        ///     Constructs a new instance of <see cref="EqualFilter"/> representing
        ///     a test that one dimensional value is equal to some fixed value.
        /// </summary>
        /// <param name="dimension">
        ///     Dimension to which the filter applies
        /// </param>
        /// <param name="operand">
        ///     Dimension level key against which to match
        /// </param>
        public EqualFilter(IDimension dimension, short operand) : base(FilterType.Equal, dimension)
        {
            this._operand = operand;
        }
    }
}
