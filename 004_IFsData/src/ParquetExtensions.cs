/*
 * Helpers for Parquet.Net: build a column schema for a variable, reach a DataSet's private column
 * and row-count fields by reflection, and cast a dataframe's handle to a DataSet.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using Parquet;
using Parquet.Data;

namespace IFs.Data
{
    internal static class ParquetExtensions
    {
        internal static IEnumerable<DataField> GetSchema(this IVariable variable)
        {
            bool b1Done = false;
            foreach (int d in variable.Dimensions)
            {
                // The first region dimension keeps its number as name and each later one is named
                // 1_2, e.g. dimensions [0, 1, 1] give columns 0, 1, 1_2 and v.
                if (d != DataExtensions.DIM_REGION || !b1Done)
                {
                    yield return new DataField(Convert.ToString(d), DataType.Short, true, false);
                    b1Done = b1Done || d == DataExtensions.DIM_REGION;
                }
                else { yield return new DataField("1_2", DataType.Short, true, false); }
            }
            yield return new DataField("v", DataType.Float, true, false);
        }

        // This ugliness is required because Parquet.NET's DataSet does not provide access to its internals.
        internal static Dictionary<string, IList> GetColumns(this DataSet ds)
        {
            // Fails with NullReferenceException if the DataSet type has no private _columns field.
            FieldInfo? fieldinfo = ds.GetType().GetField("_columns", BindingFlags.NonPublic | BindingFlags.Instance);
            return (Dictionary<string, IList>)fieldinfo!.GetValue(ds)!;
        }

        // This ugliness is required because Parquet.NET's DataSet does not provide access to its internals.
        internal static void SetRowCount(this DataSet ds, int value)
        {
            FieldInfo? fieldinfo = ds.GetType().GetField("_rowCount", BindingFlags.NonPublic | BindingFlags.Instance);
            fieldinfo!.SetValue(ds, value);
        }

        /// <summary>
        /// Throws InvalidCastException if the handle holds another type.
        /// </summary>
        internal static DataSet? GetHandle(this IDataframe df) => (DataSet?)(df.Handle);
    }
}
