namespace HMI.Core.Infrastructure.Interfaces.DeviceAccess
{
    using System;
    using System.Collections.Generic;
    using HMI.Core.Infrastructure.DeviceAccess;

    /// <summary>
    /// Represents the offline access handler interface.
    /// </summary>
    public interface IOfflineAccess
    {
        /// <summary>
        /// Writes the data to the data model.
        /// </summary>
        /// <param name="updatedArguments">List of updated arguments.</param>
        void WriteDataToDataModel(IEnumerable<IArgument> updatedArguments);

        /// <summary>
        /// Read data from data model.
        /// </summary>
        /// <param name="argumentsToRead">List of arguments to read.</param>
        /// <param name="operationCompletedCallback">Read request completed callback.</param>
        void ReadDataFromDataModel(IEnumerable<IArgument> argumentsToRead, ReadRequestCompleted operationCompletedCallback);

        /// <summary>
        /// Data model updated from external source.
        /// </summary>
        event EventHandler<DataModelUpdatedEventArgs> DataModelUpdatedFromExternalSource;
    }
}
