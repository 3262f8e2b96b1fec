using IFs.Data;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Xunit;

namespace IFs.Test;

/// <summary>
/// Dataframes over made-up dimensions: no database is read.
/// </summary>
public class DataframeTestSuite
{
    /// <summary>
    /// Each case gives the variable's dimensions after time (0 for none): time alone, time and
    /// region, time, region and sex.
    /// </summary>
    [Theory]
    [InlineData(0, 0, 1)]
    [InlineData(1, 0, 2)]
    [InlineData(1, 23, 6)]
    public void TestDataframe_allocate_append_read(int dimension1, int dimension2, int rowsPerYear)
    {
        var all = new[] { Dimension(0, 2020, 2021), Dimension(1, 1, 2), Dimension(23, 1, 3) }.ToDictionary(d => d.Id, d => (IDimension)d);
        var variable = new VariableBind { Name = "X", Dimension1 = dimension1, Dimension2 = dimension2 };
        var dimensions = variable.Dimensions.Select(d => all[d]).ToList();

        var frame = Dataframe.Allocate(variable, dimensions, 2020, 2021, 1f);
        Assert.Equal(2 * rowsPerYear, frame.RowCount);

        // One row for a later year, keyed by the first bucket of every other dimension.
        var key = new[] { (short)2022 }.Concat(dimensions.Skip(1).Select(d => d.Buckets.Keys.First())).ToArray();
        var appended = (Dataframe)frame.Append(key.Cast<object>().Append((float?)5f).ToArray());
        Assert.Equal(2 * rowsPerYear + 1, appended.RowCount);

        var context = DispatchProxy.Create<IContext, FixedContext>();
        ((FixedContext)context).Variable = variable;
        ((FixedContext)context).All = all;
        var read = Dataframe.FromStream(new MemoryStream(appended.ToBytes()), context);

        Assert.Equal(appended.RowCount, read.RowCount);
        Assert.Equal(appended.Select(r => r.Key), read.Select(r => r.Key));
        Assert.Equal(1f, read[dimensions.Select(d => d.Buckets.Keys.Last()).ToArray()]);
        Assert.Equal(5f, read[key]);
    }

    private static DimensionBind Dimension(int id, short first, short last) => new DimensionBind
    {
        Id = id,
        Name = Convert.ToString(id),
        Buckets = new SortedList<short, string>(Enumerable.Range(first, last - first + 1).ToDictionary(b => (short)b, b => Convert.ToString(b)))
    };

    /// <summary>
    /// A context that knows one variable and a few dimensions.
    /// </summary>
    public class FixedContext : DispatchProxy
    {
        internal IVariable Variable;
        internal IDictionary<int, IDimension> All;

        protected override object Invoke(MethodInfo method, object[] args) => method.Name switch
        {
            nameof(IContext.GetVariable) => Variable,
            nameof(IContext.GetDimension) => All[(int)args[0]],
            _ => throw new NotSupportedException(method.Name)
        };
    }
}
