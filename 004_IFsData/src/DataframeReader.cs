/*
 * Reads a Parquet stream into a Dataframe and can narrow it with another query builder's filters.
 * Read throws unless custom metadata holds the variable name, then copies the columns into a new
 * dataframe sized by the row count.
 */
using Parquet;
using Parquet.Data;

namespace IFs.Data
{
    internal class DataframeReader : ParquetReader
    {
        private IContext context { get; }

        public DataframeReader(Stream input, IContext context) : base(input, Dataframe.PARQUET_OPTIONS)
        {
            this.context = context;
        }

        public IDataframe Apply(IQueryBuilder source)
        {
            var result = Read();
            if (source.Filters.Count < 1)
                return result;

            // Passing null starts a query on the read data without adding a filter, and each
            // source filter is then added in turn.
            var qb = result.Filter(null);
            foreach (var filt in source.Filters.Values)
                qb = qb.Filter(filt);
            return qb.Execute();
        }

        public Dataframe Read()
        {
            var ds = base.Read();

            string? varname = null;
            if (!ds.Metadata.Custom.TryGetValue(Dataframe.IFS_VARIABLE_NAME, out varname))
                throw new ParquetException("Invalid dataframe: missing variable name.");

            var df = Dataframe.Create(varname!, context, ds.RowCount);
            df.GetHandle().Merge(ds);

            return df;
        }
    }
}
