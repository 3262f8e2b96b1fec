/*
 * Wraps a source IContext and, when constructed, reads its year and count settings and loads all
 * of its variables, dimensions and regressions into dictionaries, so later lookups of these come
 * from memory. Stage, HistoricMode, ActiveBase, DataFileDir, regression coefficients, regression
 * points and queries are still forwarded to the source on every call. Regressions are grouped by
 * name, and each group is kept sorted by input name.
 */
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace IFs.Data
{

    /// <summary>
    /// A decorator for the <see cref="IContext"/> interface that prefetches the variables, dimensions, and regressions
    /// that are provided by the source context, so that subsequent requests for this information will be returned
    /// from memory without additional file I/O.
    /// </summary>
    internal class PrefetchContext
        : IContext
    {
        /// <summary>
        /// Kept for the members that are forwarded on each call rather than read once.
        /// </summary>
        private readonly IContext _source;

        /// <summary>
        /// Read once in the constructor, so a later change to these values in the source is not
        /// seen here.
        /// </summary>
        private readonly short _first_year;
        private readonly short _first_year_history;
        private readonly short _constant_dollars_year;
        private readonly short _NGender;
        private readonly short _NPriGr;
        private readonly short _last_year;
        private readonly short _base_year;

        /// <summary>
        /// Keyed by variable name, so every name from the source must be distinct.
        /// </summary>
        private readonly IDictionary<string, IVariable> _variables;
        private readonly IDictionary<int, IDimension> _dimensions;
        /// <summary>
        /// Each name maps to all regressions that share it, ordered by InputName.
        /// </summary>
        private readonly IDictionary<string, IReadOnlyList<IRegression>> _regressions;

        public static IContext Create(IContext src)
        {
            return new PrefetchContext(src);
        }

        private PrefetchContext(IContext src)
        {
            Debug.WriteLine("initializing prefetch context");
            Debug.Indent();

            _source = src;
            _first_year = src.FirstYear;
            _last_year = src.LastYear;
            _base_year = src.BaseYear;
            _first_year_history = src.FirstYearHistory;
            _constant_dollars_year = src.ConstantDollarsYear;
            _NGender = src.NGender;
            _NPriGr = src.NPriGr;

            Debug.WriteLine("- fetching variables from source context");
            // ToDictionary throws ArgumentException on a duplicate key, so construction fails if
            // the source repeats a variable name.
            _variables = src.Variables.ToDictionary(v => v.Name);

            Debug.WriteLine("- fetching dimensions from source context");
            // The same uniqueness rule applies to dimension ids.
            _dimensions = src.Dimensions.ToDictionary(d => d.Id);

            Debug.WriteLine("- fetching regressions from source context");
            // For example, two regressions named X with input names b and a become one entry, X
            // mapped to [a, b]. ToList builds each sorted list once here, so later reads do not
            // sort again.
            _regressions = src.Regressions.GroupBy(r => r.Name).
                                           ToDictionary (grp => grp.Key, grp => (IReadOnlyList<IRegression>)grp.OrderBy(r => r.InputName).ToList());

            Debug.Unindent();
            Debug.WriteLine("initialized prefetch context");
        }

        #region IContext members

        public ExecutionStage Stage => _source.Stage;

        public bool HistoricMode => _source.HistoricMode;

        public short FirstYear => _first_year;

        public short FirstYearHistory => _first_year_history;

        public short LastYear => _last_year;

        public short BaseYear => _base_year;

        public short ConstantDollarsYear => _constant_dollars_year;

        public short NGender => _NGender;

        public short NPriGr => _NPriGr;

        public string ActiveBase => _source.ActiveBase;

        public string DataFileDir => _source.DataFileDir;

        public ICollection<string> VariableNames => _variables.Keys;

        public IEnumerable<IVariable> Variables => _variables.Values;

        /// <summary>
        /// An unknown name throws KeyNotFoundException, unlike GetRegression, which returns an
        /// empty sequence.
        /// </summary>
        public IVariable GetVariable(string name) => _variables[name];

        public ICollection<int> DimensionIds => _dimensions.Keys;

        public IEnumerable<IDimension> Dimensions => _dimensions.Values;

        /// <summary>
        /// The argument is matched against dimension Id values, not list positions, and an unknown
        /// id throws KeyNotFoundException.
        /// </summary>
        public IDimension GetDimension(int index) => _dimensions[index];

        public ICollection<string> RegressionNames => _regressions.Keys;

        public IEnumerable<IRegression> Regressions
        {
            get
            {
                // Yields each name group in turn, with regressions inside a group in InputName
                // order; the order of the groups follows the dictionary's enumeration.
                foreach (var list in _regressions.Values)
                {
                    foreach (var r in list)
                    {
                        yield return r;
                    }
                }
            }
        }

        public IEnumerable<IRegression> GetRegression(string name)
        {
            // A name with no regressions returns an empty sequence instead of throwing.
            if (! _regressions.ContainsKey(name))
            {
                return Enumerable.Empty<IRegression>();
            }
            return _regressions[name];
        }

        /// <summary>
        /// Coefficients and points are not prefetched, so each call reaches the source context.
        /// </summary>
        public IEnumerable<IRegressionCoefficients> GetRegressionCoefficients(string name) => _source.GetRegressionCoefficients(name);

        public IEnumerable<IPoint<double>> GetRegressionPoints(string name) => _source.GetRegressionPoints(name);

        // variables references in queries will just passed through to the source context.
        public IQueryBuilder Query(string variableName) => _source.Query(variableName);

        #endregion
    }
}
