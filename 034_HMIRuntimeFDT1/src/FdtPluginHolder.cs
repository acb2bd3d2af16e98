using HMI.Core;
using HMI.Runtime.Utils;
using HMI.Runtime.Utils.Infrastructure;
using System;
using System.ComponentModel;
using System.Windows.Forms;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Runtime.Utils.Services;
using MIDETRA.DTM.PrivateFunctions;

namespace HMI.Runtime.FDT1 {

    /// <summary>
    /// Holder for VCPlugins.
    /// </summary>
    public class FdtPluginHolder : UserControl, MIDETRA.DTM.PrivateFunctions.IExternGUIControl, HMI.Runtime.Utils.Infrastructure.IPluginHolder {

        /// <summary>
        /// Plugin information.
        /// </summary>
        protected IUIPlugin plugin;

        /// <summary>
        /// Locking state of the holder.
        /// </summary>
        protected bool locked;

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Plugin identifier.
        /// </summary>
        public IPluginIdentifier PluginIdentifier {
            get;
            protected set;
        }

        /// <summary>
        /// Plugin control.
        /// </summary>
        public object PluginControl {
            get { return plugin; }
        }

        /// <summary>
        /// Plugin window.
        /// </summary>
        public Control ExternControl {
            get 
            {
                // The host is given the holder itself, not the plugin, as the window.
                return this;
            }
        }

        /// <summary>
        /// Locking state of the holder.
        /// </summary>
        public bool Locked {
            get { return locked; }
            set { locked = value; }
        }

        //IExternGUIControl
        /// <summary>
        /// Determines whether the holder performs a resize.
        /// </summary>
        public bool PerformResize {
            // The holder never asks the host to resize it.
            get { return false; }
        }

       #region Events    
        /// <summary>
        /// The close plugin event occurs, when plugin should be closed.
        /// </summary>
        public event ClosePluginEventHandler ClosePluginEvent;
        #endregion Events

        //IExternGUIControl
        /// <summary>
        /// The event OpenDTMFunctionNodeRequestedEvent occurs when the plugin requests to a function.
        /// </summary>
        public event OpenDTMFunctionNodeRequestedEventHandler OpenDTMFunctionNodeRequestedEvent;

        //IExternGUIControl
        /// <summary>
        /// The event occurs when the plugin requests an external function.
        /// </summary>
        public event ReadWriteRequestedEventHandler ReadWriteRequestedEvent {
            // Added handlers are discarded, so subscribers to this event are never called.
            add { }
            remove { }
        }

        //IExternGUIControl
        /// <summary>
        /// Event for updating the data.
        /// </summary>
        public event UpdateDataEventHandler updateDataEvent;

        /// <summary>
        /// PluginHolder Constructor.
        /// </summary>
        /// <param name="appDataPath">Path for application data.</param>
        public FdtPluginHolder(string appDataPath)
        {
            InitializeComponent();

            locked = false;
            //Initialisiere Runtime Services
            InitializeRuntimeServices(appDataPath);

            // Subscribed after the services exist. The handler does not run at construction, so a
            // holder created while disabled is not locked until Enabled changes.
            this.EnabledChanged += OnFdtPluginHolderEnabledChanged;


        }

        private void InitializeRuntimeServices(string appDataPath) {

            // The default log handler is process-wide and set only once, so a later holder keeps
            // the handler built from the first holder's appDataPath.
            if (!Logger.IsDefaultLogHandlerSet) {
                Logger.SetDefaultLogHandler(new LogHandler(appDataPath));
            }

            // Unlike the log handler, the number converter is set up again by every new holder.
            StringToNumberConverterHelper.Initialize(new HMI.Core.Utils.StringToNumberConverter());

        }


        /// <summary>
        /// Initializes the plugin holder.
        /// Sets the plugin identifier and initializes the services.
        /// </summary>
        /// <param name="identifier"></param>
        public virtual void Initialize(HMI.Runtime.Utils.Infrastructure.IPluginIdentifier identifier) {
            PluginIdentifier = identifier;
            // Requires an identifier with a non-null Context. Navigation is bound to this holder,
            // so calling Initialize again replaces it.
            PluginIdentifier.Context.Navigation = new Services.Navigation(this);
        }

        /// <summary>
        /// Loads the plugin in this process: finds it, gets its contract, initializes it and shows
        /// its view in the holder. Only a plugin whose view is a WinForms control can be shown
        /// here; for any other, and on any failure, false is returned and nothing is shown.
        /// </summary>
        public virtual bool LoadPlugin() {
            if (PluginIdentifier == null) {
                return false;
            }
            try {
                IUIPlugin uiPlugin = PluginFinder.CreatePluginControl(PluginFinder.FindPluginInterface(PluginIdentifier));
                Control view = uiPlugin?.PluginView as Control;
                if (view == null) {
                    return false;
                }
                IContext context = PluginIdentifier.Context;
                context.HmiContract = new HmiContractProvider().GetContract(uiPlugin.GetRequiredContractType(context.CommunicationBus),
                    new HmiContractContext(context.Arguments, context.Environment, context.TextTable), PluginIdentifier.HmiContractAssemblyName);
                if (!uiPlugin.Initialize(context)) {
                    return false;
                }
                view.Dock = DockStyle.Fill;
                Controls.Add(view);
                // Closing the holder closes the plugin (StopPlugin raises ClosePluginEvent).
                ClosePluginEvent += uiPlugin.Close;
                plugin = uiPlugin;
                return true;
            }
            catch (Exception e) {
                Logger.Error("Cannot load plugin " + PluginIdentifier.PluginAssemblyName, e);
                return false;
            }
        }

        /// <summary>
        /// Starts the plugin.
        /// </summary>
        public void StartPlugin() {
            // Does nothing while no plugin has been assigned; the plugin field stays null unless a
            // derived class sets it.
            if (plugin != null) {
                plugin.Start();
            }
        }

        /// <summary>
        /// Stops the plugin.
        /// </summary>
        public void StopPlugin() {
            // Stopping only raises ClosePluginEvent; with no subscriber nothing happens.
            if (ClosePluginEvent != null) {
                ClosePluginEvent();
            }
        }

        /// <summary>
        /// Locks the plugin (as long as the plugin must not modify data).
        /// </summary>
        /// <param name="shouldLock">true if locked, false if not.</param>
        protected virtual void LockPlugin(bool shouldLock) {
        }

        /// <summary>
        /// Closes the plugin.
        /// </summary>
        public virtual bool Close() {
            // Returns true whether or not a close handler was attached.
            StopPlugin();
            return true;
        }

        /// <summary>
        /// Handles the EnabledChanged event of the holder.
        /// </summary>
        private void OnFdtPluginHolderEnabledChanged(object sender, EventArgs e) {
            // A disabled holder locks the plugin and an enabled one unlocks it. The base
            // LockPlugin does nothing and the Locked property is left unchanged here.
            LockPlugin(!Enabled);
        }

        //IExternalGUIControl
        /// <summary>
        /// Implements the OperationCompleted interface method of the IExternGUIControl interface.
        /// </summary>
        /// <param name="a_Result"></param>
        public void OperationCompleted(AsyncOperationResult a_Result) {
        }


        //IExternalGUIControl
        /// <summary>
        /// Implements the SetLanguage interface method of the IExternGUIControl interface.
        /// </summary>
        /// <param name="a_strLanguage"></param>
        public void SetLanguage(string a_strLanguage) {
        }

        //IExternalGUIControl
        /// <summary>
        /// Implements the UpdateDataFromExternalControl interface method of the IExternGUIControl interface.
        /// </summary>
        /// <param name="a_parameters"></param>
        /// <param name="a_env"></param>
        public virtual void UpdateDataFromExternalControl(MIDETRA.DTM.PrivateFunctions.IFunctionArgument[] a_parameters,
          MIDETRA.DTM.PrivateFunctions.IAppEnvironment a_env) {
        }

        //IExternalGUIControl
        /// <summary>
        /// Implements the UpdateDataToExternalControl interface method of the IExternGUIControl interface.
        /// </summary>
        /// <param name="a_parameters"></param>
        /// <param name="a_env"></param>
        public virtual void UpdateDataToExternalControl(MIDETRA.DTM.PrivateFunctions.IFunctionArgument[] a_parameters,
          MIDETRA.DTM.PrivateFunctions.IAppEnvironment a_env) {
        }

        //IExternalGUIControl
        /// <summary>
        /// The holder makes no snapshot of itself.
        /// </summary>
        public System.Drawing.Bitmap GetSnapshotBitmap() {
            return null;
        }

        /// <summary>
        /// Returns true only when at least one subscriber received the update request; false means
        /// no one was listening and the request was only logged.
        /// </summary>
        protected bool FireUpdateDataModelEvent() {
            // Copying the delegate to a local first means a handler removed on another thread
            // between the null check and the call cannot turn it into a null call.
            var ev = updateDataEvent;
            if (ev != null) {
                ev(this, EventArgs.Empty);
                return true;
            }
            Logger.Info(String.Format("{0}:{1} - No handler found. Backend disconnected!?", "FdtPluginHolder", "FireUpdateDataModelEvent"));
            return false;
        }

        /// <summary>
        /// Method for opening a function by id.
        /// </summary>
        /// <param name="functionId">Function id.</param>
        /// <param name="nodeId">Node id.</param>
        public void OpenFunction(string functionId, string nodeId) {
            var ev = OpenDTMFunctionNodeRequestedEvent;
            if (ev != null) {
                ev(this, new OpenDTMFunctionNodeRequestedEventArgs(functionId, nodeId));
                return;
            }
            Logger.Info(String.Format("{0}:{1} - No handler found.", "FdtPluginHolder", "OpenFunction"));
        }


        #region Component Designer generated code

        /// <summary> 
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Komponenten-Designer generierter Code

        /// <summary> 
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode "InitializeComponent" kann nicht mit dem Code-Editor
        /// geändert werden.
        /// </summary>
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        }
        #endregion

        #endregion



    }
}
