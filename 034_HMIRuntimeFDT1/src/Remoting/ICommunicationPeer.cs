using System.Collections;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using System.Runtime.Serialization.Formatters;

namespace HMI.Runtime.FDT1.Remoting
{
    /// <summary>
    /// The DTM's end of the connection to the helper process.
    /// </summary>
    public interface ICommunicationPeer
    {
        bool IsRemoteExited { get; }

        /// <summary>
        /// True once the helper's remote control object answers.
        /// </summary>
        bool RemoteCommunicationActive { get; }

        RemoteControl RemoteControl { get; }
    }

    /// <summary>
    /// Both ends register an IPC channel that takes objects and delegates of the other side (the
    /// context, the window-handle callback), which needs the full type filter.
    /// </summary>
    internal static class RemoteChannel
    {
        internal static IpcChannel Register(string name, string portName)
        {
            IDictionary properties = new Hashtable { { "name", name }, { "portName", portName } };
            IpcChannel channel = new IpcChannel(properties, new BinaryClientFormatterSinkProvider(),
                new BinaryServerFormatterSinkProvider { TypeFilterLevel = TypeFilterLevel.Full });
            ChannelServices.RegisterChannel(channel, false);
            return channel;
        }
    }
}
