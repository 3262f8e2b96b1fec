namespace IFs.Data
{
    /// <summary>
    /// Compares short arrays element by element as keys. A shorter array that is a prefix of a
    /// longer one sorts first.
    /// </summary>
    public class ShortIntKeyComparer : IEqualityComparer<short[]>, IComparer<short[]>
    {
        public static readonly IEqualityComparer<short[]> DEFAULT_INSTANCE = new ShortIntKeyComparer();

        /// <summary>
        ///     Compares two indices.
        /// </summary>
        /// <param name="x">
        ///     The base index
        /// </param>
        /// <param name="y">
        ///     The index to compare against the base index
        /// </param>
        /// <returns>
        ///     The relational ordering between the two indices.
        /// </returns>
        public int Compare(short[]? x, short[]? y)
        {
            for (int i = 0; i < Math.Min(x!.Length, y!.Length); i++)
                if (x[i] != y[i])
                    return (x[i] - y[i]);

            if (x.Length < y.Length)
                return -1;
            else if (x.Length > y.Length)
                return 1;
            return 0;
        }

        public bool Equals(short[]? x, short[]? y)
        {
            return x!.SequenceEqual(y!);
        }

        public int GetHashCode(short[] obj)
        {
            int hash = 17;

            foreach (var x in obj)
                hash = (hash * 23) + x;

            return hash;
        }
    }
}
