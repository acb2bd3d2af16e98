using System;
using System.Diagnostics;
using System.Windows;
using HMI.Core;
using HMI.Core.Utils;
using HMI.Runtime.Utils.Infrastructure;

namespace HMI.Runtime.FDT1.Remote
{
    /// <summary>
    /// The helper process. The DTM's RemoteCommunicationMaster starts it with the channel name, the
    /// folder for its log and the DTM's process id; it serves the DTM's plug-in requests on that
    /// channel until the DTM's process ends.
    /// </summary>
    public partial class App : Application
    {
        private PluginManager pluginManager;

        protected override void OnStartup(StartupEventArgs e)
        {
            base.OnStartup(e);
            Logger.SetDefaultLogHandler(new LogHandler(e.Args[1]));
            StringToNumberConverterHelper.Initialize(new StringToNumberConverter());

            pluginManager = new PluginManager(Dispatcher);
            pluginManager.Initialize(e.Args[0]);

            Process dtmProcess = Process.GetProcessById(int.Parse(e.Args[2]));
            dtmProcess.EnableRaisingEvents = true;
            dtmProcess.Exited += (sender, args) => Dispatcher.BeginInvoke(new Action(Shutdown));
        }
    }
}
