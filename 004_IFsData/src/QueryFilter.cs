namespace IFs.Data
{
    /// <summary>
    /// Base for per-dimension filters. Operands and Matcher have to agree, because merging relies
    /// on Operands while row selection relies on Matcher.
    /// </summary>
    public abstract class QueryFilter : IQueryFilter
    {
        /// <inheritdoc/>
        public FilterType Type { get; }

        /// <inheritdoc/>
        public IDimension Dimension { get; }

        public abstract IEnumerable<short> Operands { get; }

        /// <inheritdoc/>
        public abstract Func<short, bool> Matcher { get; }

        /// <summary>
        /// Checks every operand against the dimension's buckets before building anything. It
        /// returns null when the filter would match all buckets, and the builder then drops it.
        /// </summary>
        public static IQueryFilter? Create(FilterType type, IDimension dimension, params short[] operands)
        {
            foreach (var op in operands)
                if (!dimension.Buckets.ContainsKey(op))
                    throw new ArgumentException("Invalid operand for the specified dimension.");

            switch (type)
            {
                case FilterType.Equal:
                    if (operands.Length != 1)
                        throw new ArgumentException("Must specify exactly one operand.");
                    return new EqualFilter(dimension, operands[0]);

                case FilterType.NotEqual:
                    if (operands.Length != 1)
                        throw new ArgumentException("Must specify exactly one operand.");
                    return new NotEqualFilter(dimension, operands[0]);

                case FilterType.ElementOf:
                    var uniq = new HashSet<short>(operands);
                    // ElementOf is reduced to the smallest equivalent form. For a dimension with
                    // buckets {1,2,3,4}: {1,2,3,4} becomes null, {2} becomes Equal 2, {1,2,4}
                    // becomes NotEqual 3, and {2,3} becomes Between 2..3.
                    if (uniq.Count == dimension.Buckets.Count)
                        return null;
                    else if (uniq.Count == 0)
                        return new ElementOfFilter(dimension, new short[0]);
                    else if (uniq.Count == 1)
                        return new EqualFilter(dimension, uniq.First());
                    else if (uniq.Count == (dimension.Buckets.Count - 1))
                    {
                        // Opposite of ElementOf is NotElementOf, which we don't support.
                        // But if we're missing _one_ value out of the whole set of possible
                        // buckets, we can express that as a NotEqualFilter with one operand.
                        uniq.SymmetricExceptWith(dimension.Buckets.Keys);
                        return new NotEqualFilter(dimension, uniq.First());
                    }

                    // This provides some minor optimization for the extremely common case of
                    // a filter that contains a contiguous range (which is extremely common when
                    // dealing with time dimensions)
                    var lbound = uniq.Min();
                    var ubound = uniq.Max();
                    var expected = dimension.Buckets.Select(b => b.Key).Where(x => lbound <= x && x <= ubound);
                    // Uses a range only when the buckets between min and max are exactly the ones
                    // requested. For buckets {1,2,3,5}, the set {2,5} is not a range because 3 is
                    // missing.
                    if (uniq.SetEquals(expected))
                        return new BetweenFilter(dimension, lbound, ubound);

                    return new ElementOfFilter(dimension, uniq.ToArray());

                case FilterType.Between:
                    if (operands.Length != 2)
                        throw new ArgumentException("Must specify exactly two operands.");

                    var (alpha, beta) = (operands[0], operands[1]);
                    // A reversed range matches nothing, so it is turned into an empty membership
                    // filter.
                    if (alpha > beta)
                        return new ElementOfFilter(dimension, new short[0]);
                    else if (alpha == beta)
                        return new EqualFilter(dimension, alpha);

                    var allvals = new HashSet<short>(dimension.Buckets.Keys);
                    // A range that spans from the smallest bucket to the largest covers every
                    // bucket, so it returns null just as a full ElementOf does.
                    if (alpha == allvals.Min() && beta == allvals.Max())
                        return null;

                    return new BetweenFilter(dimension, alpha, beta);

                default:
                    throw new ArgumentException($"Invalid filter type {type}.");
            }
        }

        /// <summary>
        ///     Returns the result of constructing a logical conjunction between two filters.
        /// </summary>
        /// <param name="u">
        ///     The first dimension filter to conjunct
        /// </param>
        /// <param name="v">
        ///     The second dimension filter to conjunct
        /// </param>
        /// <returns>
        ///     A dimension filter representing the combined conjunction of both dimension
        ///     filters together
        /// </returns>
        private static IQueryFilter? Conjunct(IQueryFilter u, IQueryFilter v)
        {
            if (u.Dimension.Id != v.Dimension.Id)
                throw new ArgumentException("Incompatible filters.");

            var result = new HashSet<short>(u.Dimension.Buckets.Keys);

            foreach (var filt in new[] { u, v })
            {
                HashSet<short> temp = new HashSet<short>();
                switch (filt.Type)
                {
                    case FilterType.Equal:
                        temp.UnionWith(filt.Operands);
                        break;

                    case FilterType.NotEqual:
                        temp.UnionWith(filt.Dimension.Buckets.Keys);
                        temp.ExceptWith(filt.Operands);
                        break;

                    case FilterType.ElementOf:
                        temp.UnionWith(filt.Operands);
                        break;

                    case FilterType.Between:
                        // Expands the range against the dimension's actual buckets, so bucket keys
                        // that are not contiguous are handled correctly.
                        var (lbound, ubound) = (filt.Operands.Min(), filt.Operands.Max());
                        var items = u.Dimension.Buckets.Select(b => b.Key).Where(x => lbound <= x && x <= ubound);
                        temp.UnionWith(items);
                        break;

                    default:
                        throw new ArgumentException($"Invalid filter type {filt.Type}.");
                }

                result.IntersectWith(temp);
            }

            return QueryFilter.Create(FilterType.ElementOf, u.Dimension, result.ToArray());
        }

        /// <summary>
        ///     Executes a logical disjunction between two filters.
        /// </summary>
        /// <param name="u">
        ///     The first filter to disjunct
        /// </param>
        /// <param name="v">
        ///     The second filter to disjunct
        /// </param>
        /// <returns>
        ///     A dimension filter representing the set union of the specified filters
        /// </returns>
        private static IQueryFilter? Disjunct(IQueryFilter u, IQueryFilter v)
        {
            if (u.Dimension.Id != v.Dimension.Id)
                throw new ArgumentException("Incompatible filters.");

            var result = new HashSet<short>();

            foreach (var filt in new[] { u, v })
            {
                HashSet<short> temp = new HashSet<short>();
                switch (filt.Type)
                {
                    case FilterType.Equal:
                        temp.UnionWith(filt.Operands);
                        break;

                    case FilterType.NotEqual:
                        temp.UnionWith(filt.Dimension.Buckets.Keys);
                        temp.ExceptWith(filt.Operands);
                        break;

                    case FilterType.ElementOf:
                        temp.UnionWith(filt.Operands);
                        break;

                    case FilterType.Between:
                        var (lbound, ubound) = (filt.Operands.Min(), filt.Operands.Max());
                        var items = u.Dimension.Buckets.Select(b => b.Key).Where(x => lbound <= x && x <= ubound);
                        temp.UnionWith(items);
                        break;

                    default:
                        throw new ArgumentException($"Invalid filter type {filt.Type}.");
                }

                result.UnionWith(temp);
            }

            return QueryFilter.Create(FilterType.ElementOf, u.Dimension, result.ToArray());
        }

        /// <summary>
        ///     Initializes a new instance of <see cref="QueryFilter"/>. This
        ///     constructor should only be called by derived types.
        /// </summary>
        /// <param name="type">
        ///     The filtering operation type
        /// </param>
        /// <param name="dimension">
        ///     The dimension to which the filter applies
        /// </param>
        protected QueryFilter(FilterType type, IDimension dimension)
        {
            Type = type;
            Dimension = dimension;
        }

        /// <summary>
        ///     Returns the result of constructing a logical conjunction between this filter and another.
        /// </summary>
        /// <param name="other">
        ///     The other dimension filter to conjunct
        /// </param>
        /// <returns>
        ///     A dimension filter representing the combined conjunction of both dimension
        ///     filters together
        /// </returns>
        public virtual IQueryFilter? Conjunct(IQueryFilter other)
        {
            return QueryFilter.Conjunct(this, other);
        }

        /// <summary>
        ///     Executes a logical disjunction between this filter and another.
        /// </summary>
        /// <param name="other">
        ///     The other filter to disjunct
        /// </param>
        /// <returns>
        ///     A dimension filter representing the set union of the specified filters
        /// </returns>
        public virtual IQueryFilter? Disjunct(IQueryFilter other)
        {
            return QueryFilter.Disjunct(this, other);
        }
    }
}
