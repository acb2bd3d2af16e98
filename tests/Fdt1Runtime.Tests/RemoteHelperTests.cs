/*
 * Exercises the out-of-process path of the FDT1 runtime without starting the helper program. The
 * first test starts the helper's RemoteCommunicationSlave in this process and registers the DTM's
 * IPC channel by hand. It then gives an Fdt1PluginHolder fake peers: first one whose communication
 * is inactive, to show the load gives up, then one holding a proxy to the slave's RemoteControl.
 * Finally it follows the device's connection status through update calls and closes the holder.
 * The second test checks that a master with no helper program counts as exited.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using System.Threading.Tasks;
using HMI.Core.Infrastructure.Enumerations;
using HMI.Runtime.FDT1;
using HMI.Runtime.FDT1.Remoting;
using MIDETRA.DTM.PrivateFunctions;
using Xunit;

namespace Fdt1Runtime.Tests
{
    /// <summary>
    /// The remote path of the FDT1 runtime: the DTM's holder asks the helper process over the IPC
    /// channel. The helper's PluginManager and its WPF window do not run on Mono (its WindowsBase has
    /// no Dispatcher.Invoke(Action)), so the test answers the requests on the helper's remote
    /// control object as PluginManager subscribes to them.
    /// </summary>
    [Collection("WinForms")]
    public class RemoteHelperTests
    {
        /// <summary>
        /// Stands in for the helper process as the holder sees it: never exited, and holding
        /// whatever RemoteControl proxy the test assigns.
        /// </summary>
        private class Peer : ICommunicationPeer
        {
            public bool IsRemoteExited => false;
            public bool RemoteCommunicationActive { get; set; } = true;
            public RemoteControl RemoteControl { get; set; }
        }

        [Fact]
        public void Holder_OpensFollowsLocksAndClosesARemotePluginOverTheIpcChannel()
        {
            // Starts as not present, so the first update can show the connection staying offline.
            var device = new Device { DeviceCommunicationStatus = TDeviceConnectionStatus.CMNSTATUS_NOT_PRESENT };
            var env = new AppEnvironment(device);
            var slave = new RemoteCommunicationSlave();
            // The slave publishes its remote control object under the system tag and marshal URI;
            // the proxy built below connects to exactly that address.
            Assert.True(slave.Start(env.SystemTag, Fdt1PluginLoader.MarshalObjectUri));
            var requests = new List<string>();
            // The handlers record each request in order; lock and stop return true, so the holder
            // sees both accepted.
            slave.RemoteControl.PluginStartRequestEvent += id => requests.Add("start " + id.PluginInterfaceName + " " + id.Context.Arguments[0].Value);
            slave.RemoteControl.PluginLockRequestEvent += (id, lockPlugin) => { requests.Add("lock " + lockPlugin); return true; };
            slave.RemoteControl.PluginStopRequestEvent += id => { requests.Add("stop"); return true; };
            // The DTM's end of the channel, which RemoteCommunicationMaster registers under the system tag.
            IpcChannel dtmChannel = new IpcChannel(new Hashtable { { "name", env.SystemTag }, { "portName", env.SystemTag + ".Master" } }, null, null);
            ChannelServices.RegisterChannel(dtmChannel, false);

            IFunctionArgument[] arguments =
            {
                new FunctionArgument("Assembly", "Some.Wpf.Plugin"), new FunctionArgument("View", "EntryPoint"),
                new FunctionArgument("Bus", "1"), new FunctionArgument("Contract", ""), new FunctionArgument("PV", "1.5", "PV_ITEM")
            };
            var holder = new Fdt1PluginHolder(true, env.AppDataPath);
            // The identifier carries the arguments and the holder's data-model backend; the slave
            // later sees it in the start request, with interface name "EntryPoint" and first
            // argument "1.5".
            holder.Initialize(FdtPluginIdentifierBuilder.Build(arguments, env, HostType.FDT1, holder.DataModelBackend));
            // A helper that runs but never answers: the load gives up instead of waiting for ever.
            holder.SetCommunicationPeer(new Peer { RemoteCommunicationActive = false });
            // Runs on a task with a one-minute limit, so a load that waited forever fails the
            // assert instead of hanging the run.
            Task<bool> stalled = Task.Run(() => holder.LoadPlugin());
            Assert.True(stalled.Wait(TimeSpan.FromMinutes(1)));
            Assert.False(stalled.Result);
            // The proxy reaches the slave's RemoteControl at the IPC address made of the system
            // tag and the marshal URI.
            holder.SetCommunicationPeer(new Peer { RemoteControl = (RemoteControl)Activator.GetObject(typeof(RemoteControl), "ipc://" + env.SystemTag + "/" + Fdt1PluginLoader.MarshalObjectUri) });
            Assert.True(holder.LoadPlugin());

            var online = holder.PluginIdentifier.Context.DeviceAccess.OnlineAccess.ConnectionState;
            // Each update reads the device's status. NOT_PRESENT keeps the context offline, ACTIVE
            // opens the connection once and goes online, and a null Communication closes it and
            // goes offline again.
            holder.UpdateDataToExternalControl(arguments, env);
            Assert.False(online.Online);
            device.DeviceCommunicationStatus = TDeviceConnectionStatus.CMNSTATUS_ACTIVE;
            holder.UpdateDataToExternalControl(arguments, env);
            Assert.True(online.Online);
            Assert.Equal(1, device.Opened);
            env.Communication = null;
            holder.UpdateDataToExternalControl(arguments, env);
            Assert.False(online.Online);
            Assert.Equal(1, device.Closed);

            // Disabling the holder sends the lock request before Close sends stop, which gives the
            // recorded order start, lock True, stop.
            holder.Enabled = false;
            Assert.True(holder.Close());
            Assert.Equal(new[] { "start EntryPoint 1.5", "lock True", "stop" }, requests);
            // Frees the channel name so later tests can register their own.
            ChannelServices.UnregisterChannel(dtmChannel);
        }

        [Fact]
        public void Master_WithoutTheHelperProgram_CountsAsExitedAndClosesItsChannel()
        {
            string systemTag = Guid.NewGuid().ToString("N");
            // The temp folder is used for both paths, so no helper program is found there.
            var master = new RemoteCommunicationMaster(Path.GetTempPath(), Path.GetTempPath(), systemTag, Fdt1PluginLoader.MarshalObjectUri);

            master.Start();

            Assert.True(master.IsRemoteExited);
            Assert.False(master.RemoteCommunicationActive);
            // The channel named after the system tag is gone once Start has given up.
            Assert.Null(ChannelServices.GetChannel(systemTag));
        }
    }
}
