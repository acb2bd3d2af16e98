/*
 * Opens the helper's IPC channel and publishes one RemoteControl under the given object URI; a
 * failure is logged and reported as false rather than thrown.
 */
using System;
using System.Runtime.Remoting;
using HMI.Core;

namespace HMI.Runtime.FDT1.Remoting
{
    /// <summary>
    /// The helper process's end: it serves its RemoteControl at ipc://&lt;channel name&gt;/&lt;uri&gt;.
    /// </summary>
    public class RemoteCommunicationSlave
    {
        public RemoteControl RemoteControl { get; private set; }

        public bool Start(string channelName, string objectUri)
        {
            try
            {
                // The port name is the bare channel name, which is the host part of the address
                // the DTM's Connect builds.
                RemoteChannel.Register(channelName + ".Remote", channelName);
                RemoteControl = new RemoteControl();
                RemotingServices.Marshal(RemoteControl, objectUri);
                return true;
            }
            catch (Exception e)
            {
                Logger.Error("Cannot open the IPC channel " + channelName, e);
                return false;
            }
        }
    }
}
