using Parquet;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace IFs.Data
{
    internal class StorageQueryBuilder : QueryBuilder
    {
        private readonly IStorage _storage;

        public static StorageQueryBuilder Create(string variableName, IStorage storage)
        {
            var variable = storage.GetVariable(variableName);
            var dimensions = variable.Dimensions.Select(d => storage.GetDimension(d)).ToList();
            return new StorageQueryBuilder(variable, dimensions, storage);
        }

        /// <summary>
        ///     Creates a new instance of <see cref="QueryBuilder"/> for a dataframe
        ///     extracted from the specified <see cref="IStorage"/>. The
        ///     <see cref="QueryBuilder"/> can then be used to perform data queries against
        ///     that dataframe.
        /// </summary>
        /// <param name="storage">
        ///     The storage from which the dataframe is read
        /// </param>
        private StorageQueryBuilder(IVariable variable, IReadOnlyList<IDimension> dimensions, IStorage storage) : base(variable, dimensions)
        {
            _storage = storage;
        }

        /// <summary>
        /// Disposing the reader here ends its use of the stream before Execute disposes the stream.
        /// </summary>
        private IDataframe applyToStream(Stream stream)
        {
            using (var reader = new DataframeReader(stream, _storage))
                return reader.Apply(this);
        }

        /// <inheritdoc/>
        public override IDataframe Execute()
        {
            // A missing or zero-length stream gives an empty dataframe carrying the variable's
            // dimensions, so callers never have to handle null.
            using (var stream = _storage.GetVariableStream(Variable.Name)!)
            {
                if (stream is null)
                    return new Dataframe(Variable, Dimensions);
                else if (stream.Length == 0)
                    return new Dataframe(Variable, Dimensions);

                return applyToStream(stream);
            }
        }
    }
}
