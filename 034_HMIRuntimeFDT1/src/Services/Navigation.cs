/*
 * Remotable entry point that hands each navigation request straight to the plugin holder's
 * OpenFunction. Its null lease keeps it from being disconnected when a lease would expire.
 */
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Runtime.FDT1.Services
{
    public class Navigation: System.MarshalByRefObject,INavigation
    {
        FdtPluginHolder dtmPluginHolder;

        public Navigation(FdtPluginHolder dtmPluginHolder)
        {
            this.dtmPluginHolder = dtmPluginHolder;
        }

        public void Open(string functionId,string nodeId)
        {
            dtmPluginHolder.OpenFunction(functionId,nodeId);
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }
    }
}
