/*
 * Hosts HMI plugins as an FDI UI function: a concrete subclass names the assembly, entry points,
 * contract and bus, and the FDI host drives Init and then BeginClose/EndClose. Init wraps the FDI
 * device access, frame and culture into a shared environment, text table and per-plugin context,
 * loads and starts each plugin through FdiPluginHolder, shows its view as this control's content
 * and then sizes the host window. Closing first stops every holder on the UI dispatcher, waiting
 * up to one second, and then reports 100% progress asynchronously. The dispatcher captured in Init
 * is the one used for all later UI work.
 */
using Fdi.Dtm.Ui;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Core.Infrastructure.Interfaces.DeviceAccess;
using HMI.Runtime.FDI.Infrastructure;
using HMI.Runtime.FDI.Services.Communication;
using HMI.Runtime.FDI.Services.Environment;
using HMI.Runtime.Utils.Infrastructure;
using HMI.Utils.Common;
using Common.Translation;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Dispatcher = System.Windows.Threading.Dispatcher;
using TraceEventTypes = Fdi.Frame.TraceEventTypes;
using Image = System.Windows.Controls.Image;
using System.Threading.Tasks;
using Task = System.Timers.Timer;

namespace HMI.Runtime.FDI
{
    [Fdi.Dtm.Ui.UIPActivationClass]
    public abstract class FdiPluginLoader : UserControl, IDtmUiFunction
    {
        #region Constructor
        public FdiPluginLoader()
        {
            // GetType() is the concrete subclass, so the app-data path comes from the company and
            // title attributes of the plugin assembly, not of this library.
            System.Reflection.Assembly mainAssembly = Assembly.GetAssembly(GetType());
            this.AppDataPath = GetAppDataPath(mainAssembly);
            this._pluginHolders = new List<IPluginHolder>();
            this._closeDelegate = new ProgressCallbackDelegate(Close);
            this._pluginStartStopWaitTime = new System.TimeSpan(0, 0, 1);

            // Runs inside the constructor, where LogPluginInfo calls the abstract members;
            // overrides must not depend on fields the subclass constructor has not yet set, since
            // base constructors run first.
            InitializeRuntimeServices(this.AppDataPath);
            LogPluginInfo();
        }

        private void InitializeRuntimeServices(string appDataPath)
        {
            Core.Logger.RegisterHandler(new Utils.Infrastructure.LogHandler(appDataPath));
            Core.StringToNumberConverterHelper.Initialize(new Core.Utils.StringToNumberConverter());
        }

        private void LogPluginInfo()
        {
            // The first plugin name is logged as the entry point; an empty array logs an empty
            // string.
            string entryPoint = GetPluginNames().Length > 0 ? GetPluginNames()[0] : string.Empty;
            Core.Logger.Info("Starting UIP: \"" + SystemUipLabel + "\", Assembly: \"" + GetAssemblyName() + "\", EntryPoint: \"" + entryPoint + "\", Contract: \"" + GetHmiContractAssemblyName() + ".dll\"");
        }

        #endregion

        #region Abstract Methods
        protected abstract Core.Infrastructure.Enumerations.BusType GetCommunicationBus();
        protected abstract string GetAssemblyName();
        protected abstract string GetHmiContractAssemblyName();
        protected abstract string[] GetPluginNames();
        #endregion

        #region Delegates
        public static readonly string SystemUipLabel = "UIP Label";
        #endregion

        #region FDI Interface

        public void Init(
            Fdi.DeviceAccess.IDeviceAccess deviceAccess,
            Fdi.Frame.IFrame frame,
            CloseMeRequestHandler closeMeRequestCallback,
            Fdi.Dtm.Ui.Context context,
            RegionInfo currentCountry,
            CultureInfo currentCulture)
        {
            // Any context other than Online leaves the flag false.
            this.IsRunningInOnlineContext = context == Fdi.Dtm.Ui.Context.Online;
            this.CloseMeRequestCallback = closeMeRequestCallback;

            // Init must run on the UI thread: this dispatcher is later used for window sizing and
            // for stopping plugins, and CloseAllPlugins runs inline only when it was never set.
            this._uiDispatcher = Dispatcher.CurrentDispatcher;

            List<IPluginIdentifier> listOfpluginIdentifiers = this.BuildIdentifierFromFdiArguments(deviceAccess, frame, currentCulture);
            foreach (var pluginIdentifier in listOfpluginIdentifiers)
            {
                // Each successful load replaces Content, so with several plugin names the view of
                // the last one that loaded is the one shown.
                this.LoadPlugin(pluginIdentifier);
            }
            HandleHostSize();
        }

        public IAsyncResult BeginClose(ProgressCallback progress, AsyncCallback callback, object asyncState)
        {
            // Plugins are stopped synchronously before the asynchronous part starts; that part
            // only reports 100% progress through Close, run on a thread-pool thread by the
            // delegate's BeginInvoke.
            CloseAllPlugins();

            return _closeDelegate.BeginInvoke(progress, callback, asyncState);
        }

        public void EndClose(IAsyncResult asyncResult)
        {
            // Blocks until Close has run; a null or already completed result returns at once.
            if (asyncResult != null && asyncResult.IsCompleted == false)
            {
                asyncResult.AsyncWaitHandle.WaitOne();
            }
        }
        #endregion

        #region FDI Input

        /// <summary>
        /// Takes given FDI parameters (e.g. deviceAccess) and builds a container to be passed to the plugin initialization
        /// </summary>
        private List<IPluginIdentifier> BuildIdentifierFromFdiArguments(Fdi.DeviceAccess.IDeviceAccess  deviceAccess, Fdi.Frame.IFrame frame, CultureInfo currentCulture)
        {
            var deviceAccessImpl = new FdiDeviceAccess(deviceAccess, frame);
            var frameworkEnvironment = new Services.Environment.Environment(frame, currentCulture);

            // The environment is kept in a field and attached with the same app-data path the
            // loader computed, so its settings land under CommonApplicationData/company/title.
            this._frameworkEnvironment = frameworkEnvironment;
            frameworkEnvironment.Attach(this, this.AppDataPath);

            var language = frameworkEnvironment.Language;
            // The text table starts as English and is switched to the host culture's three-letter
            // ISO language name, for example deu for German.
            this.textTable.CurrentLanguage = language;

            // Plugins always receive an empty argument list here.
            IArgument[] arguments = new List<IArgument>().ToArray();

            string[] pluginNames = GetPluginNames();
            List<IPluginIdentifier> pluginIdentifiers = new List<IPluginIdentifier>();
            if (pluginNames != null)
            {
                // Every plugin gets its own Context, but all of them share the same environment,
                // device access wrapper and text table; a null name array yields an empty list, so
                // nothing is loaded.
                foreach (var pluginName in pluginNames)
                {
                    IPluginIdentifier pluginIdentifier = BuildPluginIdentifier(GetAssemblyName(), pluginName, GetHmiContractAssemblyName(), new Infrastructure.Context(arguments, this._frameworkEnvironment, deviceAccessImpl, this.textTable, Core.Infrastructure.Enumerations.HostType.FDI, this.GetCommunicationBus()));
                    pluginIdentifiers.Add(pluginIdentifier);
                }
            }

            return pluginIdentifiers;
        }

        private int check = 0;
        /// <summary>
        /// Changes the displayed language every 20 secs for two languages
        /// </summary>
        private void SimulationLanguageChanged()
        {
            // Create a timer with a twenty second interval.
            var timer = new System.Timers.Timer(20000);
            // Hook up the Elapsed event for the timer.
            timer.Elapsed += OnTimerElapsed;
            timer.Start();
        }

        /// <summary>
        /// Handle elapsed timer
        /// </summary>
        private void OnTimerElapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            if (check % 2 == 0)
            {
                this.textTable.CurrentLanguage = "deu";
            }
            else
            {
                this.textTable.CurrentLanguage = "eng";
            }
            check++;
        }

        /// <summary>
        /// Generates a stream from a resource string
        /// </summary>
        /// <param name="s">The string read from a resource file</param>
        /// <returns></returns>
        public static Stream GenerateStreamFromString(string s)
        {
            // The writer is flushed but not disposed, because disposing it would also close the
            // stream; rewinding to 0 lets the caller read from the start. Text is written with
            // StreamWriter's default UTF-8 encoding.
            var stream = new MemoryStream();
            var writer = new StreamWriter(stream);
            writer.Write(s);
            writer.Flush();
            stream.Position = 0;
            return stream;
        }

        private static IPluginIdentifier BuildPluginIdentifier(string assemblyName, string interfaceName, string hmiContractAssemblyName, IContext runningContext)
        {
            IPluginIdentifier pluginIdentifier = new PluginIdentifier();
            pluginIdentifier.PluginAssemblyName = assemblyName;
            pluginIdentifier.PluginInterfaceName = interfaceName;
            pluginIdentifier.HmiContractAssemblyName = hmiContractAssemblyName;
            pluginIdentifier.Context = runningContext;
            return pluginIdentifier;
        }
        #endregion      

        #region Private Helper
        private void LoadPlugin(IPluginIdentifier pluginIdentifier)
        {
            try
            {
                Background = new SolidColorBrush(Colors.Green);
                IPluginHolder pluginHolder = FdiPluginHolder.LoadAndStartPlugin(pluginIdentifier);
                // A view that is not a Control is logged and becomes null Content, yet the holder
                // is still recorded and announced.
                var pluginCtrl = (pluginHolder.PluginControl as Control);
                if (pluginCtrl == null)
                {
                    Core.Logger.Error("IPlugin.PluginView is not a control, but should be!");
                }

                Content = pluginCtrl;

                _pluginHolders.Add(pluginHolder);

                this.NotifyPluginLoaded(pluginHolder);
            }
            catch (ArgumentException ex)
            {
                // Only ArgumentException is caught, so a failed load is logged and the remaining
                // plugins still load; any other exception leaves Init.
                Core.Logger.Error("Loading plugin \"" + pluginIdentifier.PluginInterfaceName + "\" from assembly \"" + pluginIdentifier.PluginAssemblyName + "\" failed: " + ex);
            }
        }

        private void HandleHostSize()
        {
            // Queued at Send priority on the UI dispatcher; when the control is not yet inside a
            // Window, GetWindow returns null and nothing changes.
            this.UIDispatcher.InvokeAsync(() =>
            {
                System.Windows.Window window = System.Windows.Window.GetWindow(this);
                if (window != null)
                {
                    // Manual sizing with an 800x600 minimum and no maximum lets the window be
                    // maximized, and each later size change is mirrored by OnUipWindowSizeChanged.
                    window.SizeToContent = SizeToContent.Manual;
                    window.MinWidth = ViewMinWidth;
                    window.MinHeight = ViewMinHeight;
                    window.MaxWidth = System.Double.PositiveInfinity;
                    window.MaxHeight = System.Double.PositiveInfinity;

                    window.SizeChanged += OnUipWindowSizeChanged;
                    window.WindowState = System.Windows.WindowState.Maximized;
                }
            }, System.Windows.Threading.DispatcherPriority.Send);
        }

        void OnUipWindowSizeChanged(object sender, SizeChangedEventArgs e)
        {
            Window window = sender as Window;
            FrameworkElement uipView = window?.Content as FrameworkElement;
            if (uipView == null)
            {
                return;
            }
            // Sizes this control from the window's root content, with HeightResizeCorrection added
            // to the height: a content height of 900 gives 855.
            this.Width = uipView.ActualWidth;
            this.Height = uipView.ActualHeight + HeightResizeCorrection;
        }

        private const int ViewMinWidth = 800;
        private const int ViewMinHeight = 600;
        private const double HeightResizeCorrection = -45;

        private Dispatcher _uiDispatcher;

        public Dispatcher UIDispatcher
        {
            get { return _uiDispatcher; }
        }

        private delegate void ProgressCallbackDelegate(ProgressCallback progress);

        private Services.Environment.Environment _frameworkEnvironment;

        private ProgressCallbackDelegate _closeDelegate;

        private System.Collections.Generic.List<IPluginHolder> _pluginHolders;

        private System.TimeSpan _pluginStartStopWaitTime;

        public string AppDataPath { get; }

        /// <summary>
        /// Returns the live list that CloseAllPlugins iterates, not a copy.
        /// </summary>
        public List<IPluginHolder> PluginHolders { get { return this._pluginHolders; } }

        private SatelliteAssembliesIgnorer satelliteAssembliesIgnorer = new SatelliteAssembliesIgnorer();
        /// <summary>
        /// Shared by all plugin contexts; its language is set in BuildIdentifierFromFdiArguments.
        /// </summary>
        private readonly TextTable textTable = new TextTable("eng", new Stream[0]);

        protected bool IsRunningInOnlineContext { get; private set; }

        protected CloseMeRequestHandler CloseMeRequestCallback { get; private set; }

        private void NotifyPluginLoaded(IPluginHolder pluginHolder)
        {
            PluginLoadedEvent?.Invoke(pluginHolder);
        }

        public event PluginLoadedEventHandler PluginLoadedEvent;

        private void Close(ProgressCallback progress)
        {
            if (progress != null)
            {
                // Reports completion at 100%; a null progress callback is skipped.
                progress.Invoke(new Fdi.ProgressInfo(100));
            }
        }

        private void CloseAllPlugins()
        {
            Action action = new Action(() =>
            {
                // Null entries are skipped; StopPlugin raises each holder's ClosePluginEvent.
                foreach (var p in this._pluginHolders)
                {
                    if (p != null)
                    {
                        p.StopPlugin();
                    }
                };
            });

            if (this.UIDispatcher != null)
            {
                // The caller waits at most _pluginStartStopWaitTime, which the constructor sets to
                // one second; after that, closing continues even if some plugins have not been
                // stopped yet.
                this.UIDispatcher.BeginInvoke(action, System.Windows.Threading.DispatcherPriority.Send).Wait(_pluginStartStopWaitTime);
            }
            else
            {
                // Without a captured dispatcher, that is before Init, the stop runs on the calling
                // thread.
                action();
            }
        }

        private string GetAppDataPath(System.Reflection.Assembly mainAssembly)
        {
            AssemblyInfo info = new AssemblyInfo(mainAssembly);
            // Builds CommonApplicationData/Company/Title from the assembly's company and title
            // attributes, each part passed through FileUtils.MakeValidFileName.
            string localSettingsPath = Path.Combine(Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), FileUtils.MakeValidFileName(info.Company)), FileUtils.MakeValidFileName(info.Title));
            return localSettingsPath;
        }

        /// <summary>
        /// The setter discards its value, so the label always reads SystemUipLabel.
        /// </summary>
        public string SystemGuiLabel { get => SystemUipLabel; set { } }

        public Fdi.Frame.TraceEventTypes TraceLevel { get; set; }

        public Fdi.Dtm.Ui.IApplicationSpecificActions CustomActions { get; internal set; }

        public Fdi.Dtm.Ui.IStandardActions StandardActions { get; internal set; }
        #endregion
    }
}
