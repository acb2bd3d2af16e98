using System;
using System.Collections.Generic;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Runtime.FDT1.Services.Communication.Offline.Gateway;
using HMI.Runtime.Utils.Services.Communication;

namespace HMI.Runtime.FDT1.Services.Communication.Offline
{
    /// <summary>
    /// The DTM's data model: changes are handed to the backend, which passes them to the DTM, and
    /// the DTM's own changes come back from the backend as DataModelUpdatedFromExternalSource.
    /// </summary>
    public class DtmOfflineAccess : MarshalByRefObject, IOfflineAccess, IDtmDataModelUpdateListener
    {
        private readonly IDtmDataModelBackend dtmDataModelBackend;

        public event EventHandler<DataModelUpdatedEventArgs> DataModelUpdatedFromExternalSource;

        public DtmOfflineAccess(IDtmDataModelBackend dtmDataModelBackend)
        {
            this.dtmDataModelBackend = dtmDataModelBackend;
        }

        public void WriteDataToDataModel(IEnumerable<IArgument> updatedArguments)
        {
            CommunicationArgsChecker.ThrowIfNull(updatedArguments, "Input arguments cannot be null");
            dtmDataModelBackend.RequestDataModelUpdate(updatedArguments);
        }

        /// <summary>
        /// The arguments hold the data model's values (the DTM hands them over with every update),
        /// so each one is answered with its own value.
        /// </summary>
        public void ReadDataFromDataModel(IEnumerable<IArgument> argumentsToRead, ReadRequestCompleted operationCompletedCallback)
        {
            CommunicationArgsChecker.ThrowIfNull(argumentsToRead, "Input arguments cannot be null");
            CommunicationArgsChecker.ThrowIfNull(operationCompletedCallback, "Read request completed callback cannot be null");
            var results = new List<ArgumentResult>();
            foreach (var argument in argumentsToRead)
            {
                results.Add(new ArgumentResult(argument.CommunicationId, new DataValue(argument.Value), true, argument.Label));
            }
            operationCompletedCallback(results, RequestStatus.Success);
        }

        public void DataModelChangedFromOutside(DataModelUpdatedEventArgs args)
        {
            DataModelUpdatedFromExternalSource?.Invoke(this, args);
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }
    }
}
