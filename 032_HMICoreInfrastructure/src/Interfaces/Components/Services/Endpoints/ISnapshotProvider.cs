using System;
using System.Collections.Generic;

namespace HMI.Core.Infrastructure.Interfaces.Components.Services.Endpoints
{
    /// <summary>
    /// Represents the Snapshot provider class.
    /// </summary>
    public interface ISnapshotProvider : IServiceEndpoint
    {
        /// <summary>
        /// Gets the provider name.
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Gets the snapshot.
        /// </summary>
        /// <param name="snaphotDataCallback">Callback to get snapshot data.</param>
        void GetSnapshotDataAsync(Action<IEnumerable<IEnumerable<string>>> snaphotDataCallback);
    }
}
