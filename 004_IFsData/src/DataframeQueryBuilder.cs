using System.Collections;

namespace IFs.Data
{
    internal class DataframeQueryBuilder : QueryBuilder
    {
        /// <summary>
        ///     The dataframe to which this query builder belongs.
        /// </summary>
        private readonly Dataframe df;

        /// <summary>
        ///     Creates a new instance of <see cref="QueryBuilder"/> for the specified
        ///     dataframe. The <see cref="QueryBuilder"/> can be used to perform data
        ///     queries against the specified dataframe.
        /// </summary>
        /// <param name="df">
        ///     The dataframe to which this query builder belongs
        /// </param>
        public DataframeQueryBuilder(Dataframe df) : base(df.Variable, df.Dimensions)
        {
            this.df = df!;
        }

        /// <inheritdoc/>
        public override IDataframe Execute()
        {
            // With no filters, or with no rows, the same dataframe instance comes back rather than
            // a copy.
            if (Filters.Count < 1 || df.RowCount < 1)
                return df;

            var ds = df.GetHandle();
            var dscols = ds.GetColumns();
            // Convert.ToInt32 throws if the row count does not fit in an int.
            int dsrows = Convert.ToInt32(df.RowCount);

            // Starts with every row selected, and each filter clears the rows its dimension does
            // not match. A row survives only if all filters match it.
            var mask = new BitArray(dsrows, true);
            foreach (var filt in Filters)
            {
                var keycol = dscols[df.Fields[filt.Key]];
                var keymask = new BitArray(dsrows, false);
                foreach (int i in keycol.FindIndices(filt.Value.Matcher))
                    keymask.Set(i, true);
                // BitArray.And changes mask in place and returns it, so the assignment just
                // rebinds the same object.
                mask = mask.And(keymask);
            }

            return Dataframe.CloneWhere(df, mask);
        }
    }
}
