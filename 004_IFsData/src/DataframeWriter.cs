/*
 * Writes a dataframe's underlying Parquet data to a stream with Gzip compression, using the shared
 * Dataframe options.
 */
using Parquet;
using Parquet.Data;

namespace IFs.Data
{
    internal class DataframeWriter : ParquetWriter
    {
        public DataframeWriter(Stream output) : base(output, Dataframe.PARQUET_OPTIONS) { }

        public void Write(Dataframe df)
        {
            Write(df.GetHandle(), CompressionMethod.Gzip);
        }
    }
}
