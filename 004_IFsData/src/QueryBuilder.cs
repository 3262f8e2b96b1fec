namespace IFs.Data
{
    public abstract class QueryBuilder : IQueryBuilder
    {
        public IVariable Variable { get; }
        public IReadOnlyList<IDimension> Dimensions { get; }
        public IDictionary<int, IQueryFilter> Filters { get; }

        /// <summary>
        ///     Creates a new instance of <see cref="QueryBuilder"/> for the specified
        ///     variable. The <see cref="QueryBuilder"/> can be used to perform data
        ///     queries against that variable's dataframe.
        /// </summary>
        /// <param name="variable">
        ///     The variable to which this query builder belongs
        /// </param>
        /// <param name="dimensions">
        ///     The dimensions of the variable
        /// </param>
        protected QueryBuilder(IVariable variable, IReadOnlyList<IDimension> dimensions)
        {
            Variable = variable;
            Dimensions = dimensions;
            // Keyed by dimension position, so there is at most one filter per dimension. The
            // sorted list also makes the filters apply in dimension order.
            Filters = new SortedList<int, IQueryFilter>();
        }

        /// <inheritdoc/>
        public virtual IQueryBuilder Filter(IQueryFilter? pred)
        {
            // A null filter adds nothing, so the builder comes back unchanged. Readers depend on
            // this to get a builder with no filters.
            if (pred is null)
                return this;

            // Resolve the dimension
            int didx = Dimensions.Select(d => d.Id).ToList().IndexOf(pred.Dimension.Id);
            if (didx < 0)
                throw new ArgumentException($"Variable does not have a dimension with ID {pred.Dimension}");

            IQueryFilter? previous;
            if (Filters.TryGetValue(didx, out previous))
            {
                // A second filter on the same dimension is intersected with the first. A null
                // result means the intersection covers every bucket, so the constraint is removed
                // instead of stored.
                var next = previous.Conjunct(pred);
                if (next != null)
                    Filters[didx] = next;
                else
                    Filters.Remove(didx);
            }
            else
                Filters[didx] = pred;
            return this;
        }

        public abstract IDataframe Execute();
    }
}
