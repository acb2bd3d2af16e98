using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using System.Threading;
using HMI.Core;

namespace HMI.Runtime.FDT1.Remoting
{
    /// <summary>
    /// Starts the helper process (HMI.Runtime.FDT1.Remote.exe beside the DTM) for one IPC channel
    /// and connects to its remote control object. The DTM's end of the channel carries the system
    /// tag as its name and stays registered only while the helper runs, so the loader can tell a
    /// closed helper by the missing channel.
    /// </summary>
    public class RemoteCommunicationMaster : ICommunicationPeer
    {
        public const string RemoteProcessFileName = "HMI.Runtime.FDT1.Remote.exe";

        private readonly object sync = new object();
        private readonly string appPath;
        private readonly string appDataPath;
        private readonly string systemTag;
        private readonly string uri;
        private IpcChannel channel;
        private Process remoteProcess;
        private volatile bool isRemoteExited;
        private volatile RemoteControl remoteControl;

        public RemoteCommunicationMaster(string appPath, string appDataPath, string systemTag, string uri)
        {
            this.appPath = appPath;
            this.appDataPath = appDataPath;
            this.systemTag = systemTag;
            this.uri = uri;
        }

        public bool IsRemoteExited
        {
            get { return isRemoteExited; }
        }

        public bool RemoteCommunicationActive
        {
            get { return remoteControl != null; }
        }

        public RemoteControl RemoteControl
        {
            get { return remoteControl; }
        }

        /// <summary>
        /// The helper gets the channel name, the folder for its log and this process's id; the
        /// connection is made in the background while the helper starts.
        /// </summary>
        public void Start()
        {
            channel = RemoteChannel.Register(systemTag, systemTag + ".Master");
            remoteProcess = new Process();
            remoteProcess.StartInfo = new ProcessStartInfo(Path.Combine(appPath, RemoteProcessFileName),
                string.Format("\"{0}\" \"{1}\" {2}", systemTag, appDataPath, Process.GetCurrentProcess().Id)) { UseShellExecute = false };
            remoteProcess.EnableRaisingEvents = true;
            remoteProcess.Exited += OnRemoteProcessExited;
            try
            {
                remoteProcess.Start();
            }
            catch (Exception e)
            {
                Logger.Error("Cannot start " + RemoteProcessFileName, e);
                OnRemoteProcessExited(this, EventArgs.Empty);
                return;
            }
            new Thread(Connect) { IsBackground = true }.Start();
        }

        /// <summary>
        /// Asks the remote object for its name until it answers or the helper has gone.
        /// </summary>
        private void Connect()
        {
            RemoteControl remote = (RemoteControl)Activator.GetObject(typeof(RemoteControl), "ipc://" + systemTag + "/" + uri);
            while (!isRemoteExited)
            {
                try
                {
                    remote.ToString();
                    remoteControl = remote;
                    return;
                }
                catch (Exception)
                {
                    Thread.Sleep(100);
                }
            }
        }

        private void OnRemoteProcessExited(object sender, EventArgs e)
        {
            isRemoteExited = true;
            Stop();
        }

        /// <summary>
        /// Ends the helper if it still runs and closes the channel; a second call does nothing.
        /// </summary>
        public void Stop()
        {
            lock (sync)
            {
                remoteControl = null;
                if (!isRemoteExited && remoteProcess != null && !remoteProcess.HasExited)
                {
                    remoteProcess.Kill();
                }
                if (channel != null)
                {
                    ChannelServices.UnregisterChannel(channel);
                    channel = null;
                }
            }
        }
    }
}
