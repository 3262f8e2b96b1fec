/*
 * Holds one row as a copied array of dimension keys plus a nullable value. Enumerating a record
 * yields the keys and then the value, all as objects.
 */
using System.Collections;

namespace IFs.Data
{
    internal struct DataframeRecord : IDataframeRecord
    {
        private readonly short[] _key;
        private readonly float? _value;

        public DataframeRecord(IEnumerable<short> key, float? value)
        {
            this._key = key.ToArray();
            this._value = value;
        }

        public short[] Key { get => this._key; }

        public float? Value { get => this._value; }

        /// <summary>
        /// The value slot is counted too, so a record with three keys has length 4.
        /// </summary>
        public int Length => _key.Length + 1;

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _key.Cast<object>().Concat(new[] { _value as object }).GetEnumerator();
        }

        IEnumerator<object> IEnumerable<object>.GetEnumerator()
        {
            return _key.Cast<object>().Concat(new[] { _value as object }).GetEnumerator();
        }
    }
}
