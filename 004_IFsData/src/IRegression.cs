using System;
using System.Collections.Generic;

namespace IFs.Data
{
    public interface IRegression
    {
        /// <summary>
        /// The Name property from the Regression table.
        /// </summary>
        string Name { get; }
        string InputName { get; }
        string OutputName { get; }
        /// <summary>
        /// Seq sets one regression apart from another that has the same Name.
        /// </summary>
        short Seq { get; }

        /// <summary>
        /// The StdError property from the Regression table. Can be null.
        /// </summary>
        Double? StdError { get; }

        /// <summary>
        /// Coefficient values are keyed by name. Unlike StdError, they are not nullable.
        /// </summary>
        IReadOnlyDictionary<string, Double> Coefficients { get; }
        IReadOnlyCollection<IPoint<Double>> Points { get; }
    }
}
