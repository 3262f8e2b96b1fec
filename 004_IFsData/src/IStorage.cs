using System;
using System.Collections.Generic;
using System.IO;

namespace IFs.Data
{
    public interface IStorage : IContext, IDisposable
    {
        /// <summary>
        /// Persists any changes in this instance. 
        /// </summary>
        void Flush();

        /// <summary>
        /// Gets or opens a stream for a given variable.
        /// </summary>
        Stream GetVariableStream(string variableName);

        /// <summary>
        /// Attaches a read-writable stream for a given variable.
        /// Overwrites the stream, if it already exists.
        /// </summary>
        void PutVariableStream(string variableName, Stream payload);

        /// <summary>
        /// Gets variable data at once. 
        /// </summary>
        byte[] GetVariableData(string variableName);

        /// <summary>
        /// Saves variable data at once. 
        /// </summary>
        void PutVariableData(string variableName, byte[] payload);

        /// <summary>
        /// Returns every stored variable as a name paired with its raw bytes.
        /// </summary>
        IEnumerable<KeyValuePair<string, byte[]>> GetAllVariableData();
    }
}
