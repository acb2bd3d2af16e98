/*
 * Makes INavigation.Open asynchronous. NavigationProxy packs the two ids into a NavigationArgs,
 * wraps that in a DoWorkEventArgs and starts a BackgroundWorker. The worker's handler unwraps both
 * layers and calls the remote navigation on a worker thread. Open returns before the navigation
 * happens.
 */
using System.ComponentModel;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Runtime.FDT1.Services
{
    public class NavigationProxy:INavigation
    {
        INavigation remote;

        public NavigationProxy(INavigation remote)
        {
            this.remote = remote;
        }

        void OnWorkerDoWork(object sender, DoWorkEventArgs e)
        {
            // e.Argument is the DoWorkEventArgs given to RunWorkerAsync, so two layers must be
            // unwrapped. If either type does not match, nothing is opened.
            var doWorkEventArgs = e.Argument as DoWorkEventArgs;
            if (doWorkEventArgs == null)
            {
                return;
            }
            var navigationArgs = doWorkEventArgs.Argument as NavigationArgs;
            if (navigationArgs == null)
            {
                return;
            }
            remote.Open(navigationArgs.FunctionId, navigationArgs.NodeId);
        }

        public void Open(string functionId, string nodeId)
        {
            var worker = new BackgroundWorker();
            worker.DoWork += OnWorkerDoWork;
            // No RunWorkerCompleted handler is attached, so the caller receives neither a result
            // nor any exception raised by the remote call.
            worker.RunWorkerAsync(new DoWorkEventArgs(new NavigationArgs(functionId, nodeId)));
        }
    }


    public class NavigationArgs
    {

        public string FunctionId { get; private set; }
        public string NodeId { get; private set; }

        public NavigationArgs(string functionId, string nodeId)
        {
            FunctionId = functionId;
            NodeId = nodeId;
        }
    }
}
