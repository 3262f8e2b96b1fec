/*
 * Turns fitted regressions into estimators. One regression becomes a function of a double, by
 * piecewise-linear interpolation over its points or by a formula of named coefficients, and is
 * then bound to a series so that a string key yields an optional float. Several regressions are
 * summed term by term without intercept, then get the first one's intercept and optional logistic
 * scale. They pair with series by position, and Normalize orders them by input name.
 */
using System.Diagnostics;

namespace IFs.Data;

public static class EstimateExtensions
{
    public static Func<double, double> ToRawEstimator(this IRegression regression)
    {
        // Any point at all selects interpolation, and the coefficients are then ignored.
        return regression.Points.Count > 0 ? BuildPointEstimator(regression.Points) : BuildFormulaEstimator(regression.Coefficients);
    }

    public static SeriesEstimator ToEstimator(this IRegression regression, IDictionary<string, float?> series)
    {
        return BindSimpleEstimator(regression.ToRawEstimator(), series);
    }

    public static IEnumerable<IRegression> Normalize(this IEnumerable<IRegression> regressions, params string[] names)
    {
        // ToDictionary throws on a duplicate InputName; the count check and lookups below then
        // require names to be exactly the set of input names, in the order wanted.
        Dictionary<string, IRegression> regDict = regressions.ToDictionary(r => r.InputName, r => r);
        if (regDict.Count != names.Length) { throw new ArgumentException($"Invalid number of independent variables: {regDict.Count} expected."); }
        foreach (string name in names)
        {
            if (regDict.TryGetValue(name, out IRegression? regression))
            {
                if (regression.InputName != name) { throw new ArgumentException($"Unexpected regression {regression.Name}/{regression.InputName}: {name} expected."); }
                yield return regression;
            }
            else { throw new ArgumentException("No such regression taking " + name + " as independent variable."); }
        }
    }

    public static SeriesEstimator ToEstimator(this IEnumerable<IRegression> regressions, params IDictionary<string, float?>[] series)
    {
        IRegression[] regList = regressions.ToArray();
        if (regList.Length != series.Length) { throw new ArgumentException($"Invalid number of independent variables: {regList.Length} expected."); }
        if (regList.Length < 1) { return ContextService.NULL_ESTIMATOR; }
        if (regList.Length == 1) { return regList.Single().ToEstimator(series.Single()); }
        // Only the first regression supplies a and b9; later ones' a and b9, and the points of
        // every regression, are ignored on this path.
        IReadOnlyDictionary<string, double> coefficients = regList.First().Coefficients;
        if (!coefficients.TryGetValue("b9", out double b9)) { b9 = 0.0; }
        if (!coefficients.TryGetValue("a", out double a)) { a = 0.0; }
        // Each partial estimator yields its terms without a or b9, or null when its series lacks
        // the key.
        Func<string, double?>[] estimators = regList.Zip(series, (r, s) => BindPartialEstimator(BuildPartialEstimator(r.Coefficients), s)).ToArray();
        if (b9.IsNonZero())
        {
            return x =>
            {
                // One null term makes the sum null, so one missing input makes the whole estimate
                // null.
                double? sum = estimators.Select(f => f(x)).Aggregate((double?)0.0, (s, v) => s + v);
                // Example: a = 0, b9 = 10 and a sum of 0 give 10 / (1 + e^0) = 5.
                return sum.HasValue ? (float?)(b9 / (1.0 + Math.Exp(a + sum.Value))) : null;
            };
        }
        else { return x => (float?)(a + estimators.Select(f => f(x)).Aggregate((double?)0.0, (s, v) => s + v)); }
    }

    private static SeriesEstimator BindSimpleEstimator(Func<double, double> estimator, IDictionary<string, float?> series)
    {
        return country => series.TryGetValue(country, out float? value) && value.HasValue ? (float?)estimator(value.Value) : null;
    }

    private static Func<string, double?> BindPartialEstimator(Func<double, double> estimator, IDictionary<string, float?> series)
    {
        // Stays in double so that rounding to float happens once, after the terms are summed.
        return country => series.TryGetValue(country, out float? value) && value.HasValue ? (double?)estimator(value.Value) : null;
    }

    /// <summary>
    /// NaN fails both comparisons and so counts as zero, as do values within double.Epsilon of
    /// zero.
    /// </summary>
    internal static bool IsNonZero(this double x, double eps = double.Epsilon) { return x < -eps || x > eps; }

    internal static int BisectLeft(this double[] A, double x)
    {
        // Returns the first index whose value is not below x; A must be ascending, e.g. A = [1, 3,
        // 5]: x = 3 gives 1, x = 4 gives 2, x = 6 gives 3.
        int l = 0, h = A.Length;
        while (l < h)
        {
            int m = (l + h) / 2;
            if (A[m] < x) { l = m + 1; }
            else { h = m; }
        }
        return l;
    }
    /// <summary>
    /// Build a higher order estimator point list. Selection and ordering is assumed to be
    /// in the calling context.
    /// </summary>
    private static Func<double, double> BuildPointEstimator(IReadOnlyCollection<IPoint<double>> points)
    {
        Debug.Assert(points.Count > 0);
        IPoint<double>[] Points = [.. points.OrderBy(p => p.X)];
        double[] Xs = Points.Select(p => p.X).ToArray();
        return x =>
        {
            // For 1 <= n < length, Xs[n - 1] < x <= Xs[n], so the interpolation denominator is
            // never zero even with repeated X values.
            int n = BisectLeft(Xs, x);
            if (n < 1)
            {
                /* We assume that points are sorted by x ascending. The interpolation
                 * should stand when the desired value is out of bounds.
                 */
                return Points[0].Y;
            }
            else if (1 <= n && n < Xs.Length)
            {
                /* Compute a linear interpolation */
                IPoint<double> a = Points[n - 1], b = Points[n];
                // Example: points (1, 10) and (3, 30) at x = 2 give n = 1 and (10 * 1 + 30 * 1) /
                // 2 = 20.
                return (a.Y * (b.X - x) + b.Y * (x - a.X)) / (b.X - a.X);
            }
            else
            {
                // Inputs beyond the largest X clamp to its Y, just as those below the smallest
                // clamp to the first point's Y.
                return Points[Points.Length - 1].Y;
            }
        }
        ;
    }
    private static Func<double, double> BuildFormulaEstimator(IReadOnlyDictionary<string, double> coefficients)
    {
        // Absent coefficients default to 0, yet b5 * x^b6 still adds b5 when b6 is absent, as x^0
        // is 1, and b7 * e^(b8 x) adds b7 when b8 is absent.
        if (!coefficients.TryGetValue("b1", out double b1)) { b1 = 0.0; }
        if (!coefficients.TryGetValue("b2", out double b2)) { b2 = 0.0; }
        if (!coefficients.TryGetValue("b3", out double b3)) { b3 = 0.0; }
        if (!coefficients.TryGetValue("b4", out double b4)) { b4 = 0.0; }
        if (!coefficients.TryGetValue("b5", out double b5)) { b5 = 0.0; }
        if (!coefficients.TryGetValue("b6", out double b6)) { b6 = 0.0; }
        if (!coefficients.TryGetValue("b7", out double b7)) { b7 = 0.0; }
        if (!coefficients.TryGetValue("b8", out double b8)) { b8 = 0.0; }
        if (!coefficients.TryGetValue("b9", out double b9)) { b9 = 0.0; }
        // The log term is 0 for x <= 0; a nonzero b9 turns the sum S into b9 / (1 + e^S),
        // otherwise S is returned, e.g. only a = 2 and b1 = 3 at x = 4 gives 14.
        if (!coefficients.TryGetValue("a", out double a)) { a = 0.0; }
        /* This style of generating estimators is inefficient, because we duplicate the various
         * bits in several places. A better solution would rewrite the IRegression interface so 
         * that it delivers a stack language that conveys the formula, would interpret it cleverly here, 
         * for example by caching sub-expressions.
         */
        if (b9.IsNonZero()) { return x => b9 / (1.0 + Math.Exp(a + b1 * x + b2 * Math.Pow(x, 2) + b3 * Math.Pow(x, 3) + b4 * Math.Log((x <= 0) ? 1 : x, Math.E) + b5 * Math.Pow(x, b6) + b7 * Math.Exp(b8 * x))); }
        else { return x => a + b1 * x + b2 * Math.Pow(x, 2) + b3 * Math.Pow(x, 3) + b4 * Math.Log((x <= 0) ? 1 : x, Math.E) + b5 * Math.Pow(x, b6) + b7 * Math.Exp(b8 * x); }
    }
    /// <summary>
    /// The multi-regression ToEstimator applies a and b9 once to the combined sum of these terms.
    /// </summary>
    private static Func<double, double> BuildPartialEstimator(IReadOnlyDictionary<string, double> coefficients)
    {
        if (!coefficients.TryGetValue("b1", out double b1)) { b1 = 0.0; }
        if (!coefficients.TryGetValue("b2", out double b2)) { b2 = 0.0; }
        if (!coefficients.TryGetValue("b3", out double b3)) { b3 = 0.0; }
        if (!coefficients.TryGetValue("b4", out double b4)) { b4 = 0.0; }
        if (!coefficients.TryGetValue("b5", out double b5)) { b5 = 0.0; }
        if (!coefficients.TryGetValue("b6", out double b6)) { b6 = 0.0; }
        if (!coefficients.TryGetValue("b7", out double b7)) { b7 = 0.0; }
        if (!coefficients.TryGetValue("b8", out double b8)) { b8 = 0.0; }
        return x => b1 * x + b2 * Math.Pow(x, 2) + b3 * Math.Pow(x, 3) + b4 * Math.Log((x <= 0) ? 1 : x, Math.E) + b5 * Math.Pow(x, b6) + b7 * Math.Exp(b8 * x);
    }
}
