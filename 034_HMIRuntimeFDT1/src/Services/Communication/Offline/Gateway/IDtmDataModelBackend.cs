using System.Collections.Generic;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Runtime.FDT1.Services.Communication.Offline.Gateway
{
    /// <summary>
    /// The gate to the DTM's data model: takes the plug-in's changed arguments for the DTM and tells
    /// its listeners of the DTM's changes.
    /// </summary>
    public interface IDtmDataModelBackend
    {
        /// <summary>
        /// False when nobody took the request to the DTM.
        /// </summary>
        bool RequestDataModelUpdate(IEnumerable<IArgument> transactionArgs);

        void AddListener(IDtmDataModelUpdateListener listener);
    }

    public interface IDtmDataModelUpdateListener
    {
        void DataModelChangedFromOutside(DataModelUpdatedEventArgs args);
    }
}
