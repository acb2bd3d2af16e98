/*
 * Two pieces of state are shared across threads: the listener list and the waiting values keyed by
 * argument ID, each guarded by locking that collection itself. Initialize should set the count of
 * leading load arguments before the DTM hands over its arguments, because both the fetch and the
 * notification loops start at that index.
 */
using System;
using System.Collections.Generic;
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Runtime.FDT1.Infrastructure;
using HMI.Runtime.Utils;
using MIDETRA.DTM.PrivateFunctions;

namespace HMI.Runtime.FDT1.Services.Communication.Offline.Gateway
{
    /// <summary>
    /// The DTM side of the data model. A change of the plug-in waits here until the DTM, told by
    /// UpdateData, fetches it through UpdateDataFromExternalControl; the function arguments then
    /// take the waiting values, matched by ID. Only the arguments after the leading load arguments
    /// belong to the plug-in.
    /// </summary>
    public class DtmDataModelBackend : MarshalByRefObject, IDtmDataModelBackend
    {
        private readonly List<IDtmDataModelUpdateListener> listeners = new List<IDtmDataModelUpdateListener>();
        /// <summary>
        /// Keyed by argument ID; a second request for the same ID before the DTM fetches overwrites
        /// the first, so only the last value reaches the DTM.
        /// </summary>
        private readonly Dictionary<string, string> pendingValues = new Dictionary<string, string>();
        /// <summary>
        /// Stays 0 until Initialize runs, and then every argument counts as the plug-in's.
        /// </summary>
        private int consumedArgumentCount;

        public event EventHandler UpdateData;

        public void Initialize(int consumedArgumentCount)
        {
            this.consumedArgumentCount = consumedArgumentCount;
        }

        public void AddListener(IDtmDataModelUpdateListener listener)
        {
            lock (listeners)
            {
                listeners.Add(listener);
            }
        }

        public bool RequestDataModelUpdate(IEnumerable<IArgument> transactionArgs)
        {
            lock (pendingValues)
            {
                foreach (IArgument argument in transactionArgs)
                {
                    pendingValues[argument.Id] = argument.Value;
                }
            }
            // The values are stored even when nobody handles UpdateData, so they stay waiting for
            // a later fetch; the handler is copied first so an unsubscribe between the check and
            // the call cannot leave it null.
            EventHandler handler = UpdateData;
            if (handler == null)
            {
                return false;
            }
            handler(this, EventArgs.Empty);
            return true;
        }

        public void ProvideDataForPendingDataModelUpdate(IFunctionArgument[] functionArguments)
        {
            lock (pendingValues)
            {
                // Example: with consumedArgumentCount 2 and five arguments, only indexes 2 to 4
                // are matched; an argument without an ID or without a waiting value keeps its own
                // value.
                for (int i = consumedArgumentCount; i < functionArguments.Length; i++)
                {
                    string value;
                    if (functionArguments[i].ID != null && pendingValues.TryGetValue(functionArguments[i].ID, out value))
                    {
                        functionArguments[i].Value = value;
                    }
                }
                // Every waiting value is dropped, including IDs that matched no argument, so none
                // is applied on a later fetch.
                pendingValues.Clear();
            }
        }

        /// <summary>
        /// Hands the DTM's current values of the plug-in's arguments to every listener.
        /// </summary>
        public void HandleDataModelUpdated(IFunctionArgument[] functionArguments, IAppEnvironment environment)
        {
            var arguments = new List<IArgument>();
            for (int i = consumedArgumentCount; i < functionArguments.Length; i++)
            {
                arguments.Add(new Argument(functionArguments[i], environment));
            }
            var args = new DataModelUpdatedEventArgs(arguments, environment.Language, DataModelUpdateReason.General);
            IDtmDataModelUpdateListener[] targets;
            lock (listeners)
            {
                // The listeners are copied under the lock and called outside it, so a listener
                // added during this round is not notified in it.
                targets = listeners.ToArray();
            }
            foreach (IDtmDataModelUpdateListener listener in targets)
            {
                SafeCall.Execute(() => listener.DataModelChangedFromOutside(args), "HandleDataModelUpdated", "Failed to notify!");
            }
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }
    }
}
