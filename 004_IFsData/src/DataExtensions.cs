using System.Collections;
using System.Data;
using System.Data.Common;
using System.Linq.Expressions;
using System.Runtime.CompilerServices;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Metadata;
using Microsoft.EntityFrameworkCore.Infrastructure;

namespace IFs.Data
{
    /// <summary>
    /// Shared helpers for dimension grids, index searches and table metadata. DIM_TIME and
    /// DIM_REGION are the ids that the Parquet schema builder checks against.
    /// </summary>
    public static class DataExtensions
    {
        public const int DIM_TIME = 0, DIM_REGION = 1;
        public const string DIM_TIME_NAME = "Time", DIM_REGION_NAME = "Region";

        /// <summary>
        /// Expands a list of <paramref name="sequences"/> into the mirro-image of a columnar representation.
        /// </summary>
        /// <typeparam name="T">Element type of all the sequences.</typeparam>
        /// <param name="sequences">List of enumerables of type <typeparamref name="T"/> to expand.</param>
        /// <returns>List of enumerators of type <typeparamref name="T"/>.</returns>
        /// <remarks>The result of product expansion can be iterated using nested loops or by flattening all of them.</remarks>
        public static IEnumerable<IEnumerable<T>> CartesianProduct<T>(this IEnumerable<IEnumerable<T>> sequences)
        {
            // Each sequence is read once into an array, because every column is later replayed
            // many times.
            T[][] buckets = sequences.Select(s => s.ToArray()).ToArray();
            int n = buckets.Length;
            // No sequences gives one empty column rather than no result.
            if (n == 0) { yield return Enumerable.Empty<T>(); yield break; }

            // The product of all bucket sizes is the row count of the grid. For sizes 2, 3 and 4
            // it is 24.
            int total = buckets.Select(b => b.Length).Aggregate(1, (a, b) => a * b);
            // Any empty bucket means the grid has no rows, so one empty column is returned.
            if (total == 0) { yield return Enumerable.Empty<T>(); yield break; }

            // left is how many times a column's whole cycle repeats, and right is how many times
            // each element repeats in a row. For sizes [2,3] the first column is a0 a0 a0 a1 a1 a1
            // (left 1, right 3) and the second is b0 b1 b2 b0 b1 b2 (left 2, right 1).
            int left = 1, right = total;
            foreach (T[] b in buckets)
            {
                int size = b.Length;
                // right must shrink before this column is built and left must grow after it.
                // Swapping these steps misaligns every column.
                right /= size;
                yield return new ColumnarEnumerator<T>(b, left, right);
                left *= size;
            }
        }

        /// <summary>
        /// Ziips a list of <paramref name="sequences"/> into an enumeration of columns as enumerations of rows.
        /// </summary>
        /// <typeparam name="T">Element type of all the sequences.</typeparam>
        /// <param name="sequences">List of enumerables of type <typeparamref name="T"/> to expand.</param>
        /// <returns>List of enumerables of type <typeparamref name="T"/>.</returns>
        /// <remarks>The result of zipped expansion can be iterated by rows or columns.</remarks>
        public static IEnumerable<IEnumerable<T>> Transpose<T>(this IEnumerable<IEnumerable<T>> sequences)
        {
            // One enumerator is kept per column. Each is probed with MoveNext and rewound with
            // Reset, so every column must support Reset.
            IEnumerator<T>[] columns = sequences.Select(s => s.GetEnumerator()).ToArray();
            // No columns, or any column without a first element, gives a single empty row.
            if (columns.Length == 0) { return [Enumerable.Empty<T>()]; }
            foreach (var c in columns)
            {
                if (!c.MoveNext()) { return [Enumerable.Empty<T>()]; }
                c.Reset();
            }
            return new ZippedEnumerator<T>(columns);
        }

        /// <summary>
        /// With slim the result is one sequence of bucket keys per grid point; otherwise it is
        /// one sequence per dimension, each as long as the grid.
        /// </summary>
        public static IEnumerable<IEnumerable<short>> MeshGrid(this IEnumerable<IDimension> dimensions, bool slim = false)
        {
            return slim 
                ? dimensions.Select(d => d.Buckets.Keys).CartesianProduct().Transpose()
                : dimensions.Select(d => d.Buckets.Keys).CartesianProduct();
        }

        /// <summary>
        /// The attributes of type A on a member, inherited ones included.
        /// </summary>
        internal static IEnumerable<A> FindAttributes<A>(this System.Reflection.MemberInfo info) where A : Attribute
            => ForecastServiceBase.FindAttributes<A>(info);

        public static int? FirstOrNull(this IEnumerable<int> elements, Func<int, bool> predicate)
        {
            foreach (int elem in elements)
            {
                if (predicate(elem)) { return elem; }
            }
            return null;
        }

        /// <summary>
        /// Yields the zero-based positions whose element matches, in source order.
        /// </summary>
        public static IEnumerable<int> FindIndices<T>(this IEnumerable<T> elements, Func<T, bool> predicate)
        {
            return elements
                .Select((value, index) => new { value, index })
                .Where(x => predicate(x.value))
                .Select(x => x.index);
        }

        public static IEnumerable<int> FindIndices<T>(this System.Collections.IEnumerable elements, Func<T, bool> predicate) => elements.Cast<T>().FindIndices(predicate);

        public static bool IsConsecutive(this IEnumerable<short> elements)
        {
            return !elements.Select((value, index) => value - index).Distinct().Skip(1).Any();
        }

        public static bool IsConsecutive(this IEnumerable<int> elements)
        {
            return !elements.Select((value, index) => value - index).Distinct().Skip(1).Any();
        }

        /*
         * This ugliness is required because Microsoft.EntityFrameworkCore does not provide raw metadata access
         * for reading purposes. A better solution will have to wait.
         */
        internal static Type? GetModelType(this DbContext context, string propertyName)
        {
            // Non-public DbSet properties are searched as well. The property's first generic
            // argument is taken as the entity type.
            var setInfo = context.GetType().GetProperty(propertyName, System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
            if (setInfo == null) return null;

            return setInfo.PropertyType.GetGenericArguments()[0];
        }

        internal static IEnumerable<string> FindFields(this DbContext context, Type modelType)
        {
            // The table name comes from the EF model mapping, not from the class name.
            var s = context.Model.FindEntityType(modelType);
            String tableName = s.GetTableName();
            DbConnection conn = context.Database.GetDbConnection();
            // A closed connection is opened here and is left open for the context to own.
            if (conn.State == ConnectionState.Closed) { conn.Open(); }
            using var cmd = conn.CreateCommand();
            // Doubling ']' keeps the name inside the bracketed identifier. LIMIT 0 returns only
            // the column layout, so no rows are read.
            cmd.CommandText = "SELECT * FROM [" + tableName?.Replace("]", "]]") + "] LIMIT 0";
            using var reader = cmd.ExecuteReader();
            for (int i = 0; i < reader.FieldCount; i++)
            {
                yield return reader.GetName(i);
            }
        }

        internal static IEnumerable<T> DistinctBy<T, TIdentity>(this IEnumerable<T> source, Func<T, TIdentity> identitySelector)
        {
            return source.Distinct(By(identitySelector));
        }

        private static IEqualityComparer<TSource> By<TSource, TIdentity>(Func<TSource, TIdentity> identitySelector)
        {
            return new DelegateComparer<TSource, TIdentity>(identitySelector);
        }

        /// <summary>
        /// Two items are equal when their selected identities are equal under object.Equals. The
        /// hash uses the same identity, so both methods stay consistent.
        /// </summary>
        private class DelegateComparer<T, TIdentity> : IEqualityComparer<T>
        {
            private readonly Func<T, TIdentity> identitySelector;

            public DelegateComparer(Func<T, TIdentity> identitySelector)
            {
                this.identitySelector = identitySelector;
            }

            public bool Equals(T x, T y)
            {
                return object.Equals(identitySelector(x), identitySelector(y));
            }

            public int GetHashCode(T obj)
            {
                return identitySelector(obj).GetHashCode();
            }
        }

        #region Implementation Details
        /// <summary>
        /// Replays one bucket as one column of the Cartesian grid: each element repeats right
        /// times, and the full pass over data repeats left times.
        /// </summary>
        internal struct ColumnarIterator<T> : IEnumerator<T>
        {
            private readonly int left, right;
            private readonly T[] data;
            private int i, j, k;

            public ColumnarIterator(T[] data, int left, int right)
            {
                this.data = data; this.left = left; this.right = right;
                this.i = this.j = 0; this.k = -1;
            }

            public void Dispose() { }

            /* For compactness, i stops upon reaching left which is destined to initial 0, whereas the max of j and k
             * is not a bound on any dimension (i < left => ((j < data.Length) && (k < right)), while k is constrained
             * within each of the columns.
             */
            public bool MoveNext()
            {
                // k counts repeats of data[j]. On wrap, j moves to the next element, and when j
                // wraps in turn, i counts one full pass.
                if (++k >= right) { // This is slightly tricky.
                    k = 0;
                    if (++j >= data.Length) {
                        j = 0;
                        i++;
                    }
                }
                // The column ends after left full passes, which yields left * data.Length * right
                // items, the grid's row count.
                return i < left;
            }

            /// <summary>
            /// This is valid only after MoveNext has returned true, because before that k is -1 but
            /// j is already 0.
            /// </summary>
            public T Current => data[j];

            object? IEnumerator.Current => data[j];

            public void Reset()
            {
                // This restores the constructor's state, so the column can be replayed from the
                // start.
                i = j = 0; k = -1;
            }
        }

        internal sealed class ColumnarEnumerator<T>(T[] data, int left, int right) : IEnumerable<T>
        {
            private readonly T[] data = data;
            private readonly int left = left;
            private readonly int right = right;

            IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }

            public IEnumerator<T> GetEnumerator() { 
                return new ColumnarIterator<T>(this.data, this.left, this.right);
            }
        }

        /// <summary>
        /// Advances all columns together. A row ends the sequence as soon as any column runs out.
        /// </summary>
        internal struct ZippedIterator<T>(IEnumerator<T>[] columns) : IEnumerator<IEnumerable<T>>
        {
            private IEnumerator<T>[] columns = columns;
            private IEnumerable<T>? buffer = null;

            public void Dispose()
            {
                // The column enumerators belong to this iterator and are disposed with it.
                foreach (var c in columns) { c.Dispose(); }
                this.columns = null!;
                this.buffer = null;
            }

            public bool MoveNext()
            {
                foreach (var c in columns) { if (!c.MoveNext()) { return false; } }
                // The row is a deferred projection of each column's Current, so it must be read
                // before the next MoveNext.
                this.buffer = columns.Select(c => c.Current);
                return true;
            }

            public void Reset()
            {
                foreach (var c in this.columns) { c.Reset(); }
                this.buffer = null;
            }

            public IEnumerable<T>? Current => buffer;

            object? IEnumerator.Current => buffer;
        }

        internal sealed class ZippedEnumerator<T>(IEnumerator<T>[] columns) : IEnumerable<IEnumerable<T>>
        {
            private readonly IEnumerator<T>[] columns = columns;

            IEnumerator IEnumerable.GetEnumerator()
            {
                return GetEnumerator();
            }

            public IEnumerator<IEnumerable<T>> GetEnumerator()
            {
                foreach (var c in this.columns) { c.Reset(); }
                var result = new ZippedIterator<T>(this.columns);
                return result;
            }
        }
        #endregion
    }
}
