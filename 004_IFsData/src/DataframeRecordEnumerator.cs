/*
 * Yields one record per row by walking the key columns, turned into rows by Transpose, in step
 * with the value column. Each read of Current builds a new record from both cursors.
 */
using System.Collections;

namespace IFs.Data
{
    internal sealed class DataframeRecordEnumerator : IEnumerator<IDataframeRecord>
    {
        private readonly IEnumerator<IEnumerable<short>> keyCursor;
        private readonly IEnumerator<float?> valueCursor;

        public DataframeRecordEnumerator(IEnumerable<IList<short>> keyCols, IList<float?> valueCol)
        {
            this.keyCursor = keyCols.Transpose().GetEnumerator();
            this.valueCursor = valueCol.GetEnumerator();
        }

        object IEnumerator.Current =>
            new DataframeRecord(keyCursor.Current, valueCursor.Current);

        IDataframeRecord IEnumerator<IDataframeRecord>.Current =>
            new DataframeRecord(keyCursor.Current, valueCursor.Current);

        bool IEnumerator.MoveNext()
        {
            // The value cursor advances only if a key row exists, so iteration stops at whichever
            // sequence ends first.
            return keyCursor.MoveNext() && valueCursor.MoveNext();
        }

        void IEnumerator.Reset()
        {
            keyCursor.Reset();
            valueCursor.Reset();
        }

        void IDisposable.Dispose()
        {
            keyCursor.Dispose();
            valueCursor.Dispose();
        }
    }
}
