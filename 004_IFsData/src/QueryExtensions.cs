/*
 * Builds query filters on a dimension, compares filters, and moves dataframes in and out of an
 * IStorage as serialized bytes. An absent or empty stored value loads as a dataframe created with
 * no data, and saving stores null instead of an empty payload, so both directions agree on what
 * empty means.
 */
using System;
using System.IO;
using System.Linq;
using System.Collections.Generic;
using System.Data;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.ChangeTracking;
using Linq = System.Linq.Enumerable;
using ParallelLinq = System.Linq.ParallelEnumerable;

namespace IFs.Data
{
    public static class QueryExtensions
    {

        /// <summary>
        /// Each builder wraps its operands with the given FilterType; BTWN passes the bounds as
        /// [lbound, ubound] in that order.
        /// </summary>
        public static IQueryFilter NEQ(this IDimension dimension, short operand) 
        {
            return QueryFilter.Create(FilterType.NotEqual, dimension, [operand]);
        }

        public static IQueryFilter EQ(this IDimension dimension, short operand)
        {
            return QueryFilter.Create(FilterType.Equal, dimension, [operand]);
        }

        public static IQueryFilter ANY(this IDimension dimension, params short[] operands)
        {
            return QueryFilter.Create(FilterType.ElementOf, dimension, operands);
        }

        public static IQueryFilter BTWN(this IDimension dimension, short lbound, short ubound)
        {
            return QueryFilter.Create(FilterType.Between, dimension, [lbound, ubound]);
        }

        /// <summary>
        /// An ElementOf filter with no operands, built from an empty array rather than null.
        /// </summary>
        public static IQueryFilter EMPTY(this IDimension dimension)
        {
            return QueryFilter.Create(FilterType.ElementOf, dimension, Array.Empty<short>());
        }

        public static bool Equal(this IQueryFilter target, IQueryFilter source)
        {
            // Operands must match in the same order, so ANY(1, 2) and ANY(2, 1) are not Equal.
            return target.Type == source.Type && target.Dimension.Id == source.Dimension.Id && target.Operands.SequenceEqual(source.Operands);
        }

        public static IDataframe? LoadDataframe(this IStorage run, string variableName) {
            using Stream? s = run.GetVariableStream(variableName);
            if (s == null) { return Dataframe.Create(variableName, run, null); }
            else { return (s.Length == 0) ? Dataframe.Create(variableName, run, null) : Dataframe.FromStream(s, run); }
        }

        public static void SaveDataframe(this IStorage run, IDataframe df)
        {
            if (df.RowCount > 0) { 
                byte[] data = df.ToBytes(); 
                if (data.Length != 0) { run.PutVariableData(df.Variable.Name, data); }
                else { run.PutVariableData(df.Variable.Name, null); } 
            }
            else { run.PutVariableData(df.Variable.Name, null); }
        }

        public static IEnumerable<IDataframe> LoadAllDataframes(this IStorage run)
        {
            IContext prefetch = PrefetchContext.Create(run);
            // AsParallel without AsOrdered may not keep the storage order, deserialization runs
            // lazily when the result is enumerated, and every dataframe shares the one prefetch
            // context.
            return run.GetAllVariableData().AsParallel().Select(
                kv =>
                {
                    if (kv.Value == null || kv.Value.Length == 0)
                    {
                        return Dataframe.Create(kv.Key, prefetch, null);
                    }
                    else
                    {
                        using MemoryStream? s = new(kv.Value);
                        if (s == null || s.Length == 0)
                        {
                            return Dataframe.Create(kv.Key, prefetch, null);
                        }
                        // The memory stream is disposed once this lambda returns.
                        return Dataframe.FromStream(s, prefetch);
                    }
                }
            );
        }
    }
}
