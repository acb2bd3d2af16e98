/*
 * Stands between a DTM data model backend and the plugin: update requests are forwarded to the
 * backend, and change notifications the backend sends here are posted to the UI dispatcher, their
 * arguments wrapped in ArgumentBox, and handed to the one registered listener.
 */
using HMI.Core.Infrastructure.DeviceAccess;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Runtime.Utils;
using System;
using System.Collections.Generic;
using System.Windows.Threading;

namespace HMI.Runtime.FDT1.Services.Communication.Offline.Gateway
{
    public class DtmDataModelBackendProxy : MarshalByRefObject, IDtmDataModelBackend, IDtmDataModelUpdateListener
    {
        private readonly IDtmDataModelBackend _dtmDataModelBackend;
        private Dispatcher uiDispatcher;
        private IDtmDataModelUpdateListener dataModelUpdatelistener;

        public DtmDataModelBackendProxy(IDtmDataModelBackend dtmDataModelBackend, Dispatcher dispatcher)
        {
            this._dtmDataModelBackend = dtmDataModelBackend;
            uiDispatcher = dispatcher;
        }

		public bool RequestDataModelUpdate(IEnumerable<IArgument> transactionArgs)
        {
			HMI.Core.Logger.Debug($"{nameof(DtmDataModelBackendProxy)}:{nameof(RequestDataModelUpdate)} - pass arguments to backend (IPC)");
			bool result = SafeCall.GetValue(() =>
			{
				return this._dtmDataModelBackend.RequestDataModelUpdate(transactionArgs);
			}, nameof(RequestDataModelUpdate), $"{nameof(DtmDataModelBackendProxy)}:{nameof(RequestDataModelUpdate)} - failed");
            return result;
		}

        /// <summary>
        /// Returning null gives this remoting object an infinite lease, so it is not disconnected
        /// while clients hold it.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        public void AddListener(IDtmDataModelUpdateListener listener)
        {
            // Only one listener is kept; a later call replaces the earlier one.
            dataModelUpdatelistener = listener;
        }

        public void NotifyListeners(DataModelUpdatedEventArgs args)
        {
            dataModelUpdatelistener?.DataModelChangedFromOutside(args);
        }

        public void DataModelChangedFromOutside(DataModelUpdatedEventArgs args)
        {
            // BeginInvoke returns at once, so the backend's call does not wait for the listener.
            uiDispatcher.BeginInvoke(new Action(() =>
            {
                List<IArgument> args4MainWindow = new List<IArgument>();
                foreach (IArgument at in args.Arguments)
                {
                    args4MainWindow.Add(new ArgumentBox(at));
                }
                // The wrapped list replaces the original arguments on the same event object before
                // it is passed on.
                args.Arguments = args4MainWindow;

                NotifyListeners(args);
            }));
        }
    }
}
