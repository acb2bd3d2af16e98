/*
 * Hosts an FDT1.2 device type manager plugin inside a WinForms control. The plugin is loaded
 * either in-process through the base class or in a separate process through a communication peer.
 * For a remote plugin, the native window handle it reports is restyled and reparented under this
 * control with Win32 calls, then kept sized to the control. Each host update cycle goes through
 * UpdateDataToExternalControl, which moves a private connection state from Offline to
 * ConnectionPending or Connected, opens or closes the ICommunication, and copies communication IDs
 * into the context arguments. SetCommunicationPeer has to be called before LoadPlugin on the
 * remote path.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using HMI.Core;
using HMI.Core.Infrastructure.Interfaces;
using HMI.Runtime.FDT1.Remoting;
using HMI.Runtime.FDT1.Services.Communication;
using HMI.Runtime.FDT1.Services.Communication.Offline.Gateway;
using HMI.Runtime.FDT1.Services.Communication.Online;
using HMI.Runtime.Utils.Infrastructure;
using MIDETRA.DTM.PrivateFunctions;
using Environment = System.Environment;
using Timer = System.Timers.Timer;

namespace HMI.Runtime.FDT1
{
    /// <summary>
    /// Describes hosting environment for the FDT1.2 device type manager.
    /// </summary>
    public class Fdt1PluginHolder : FdtPluginHolder
    {
        //Show and hide childs
        [DllImport("User32.dll")]
        static extern bool ShowWindow(IntPtr handle, int nCmdShow);

        //Used for windows stuff
        [DllImport("user32.dll")]
        static extern uint GetWindowLong(IntPtr hWnd, int nIndex);
        //Used for windows stuff
        [DllImport("user32.dll")]
        static extern int SetWindowLong(IntPtr hWnd, int nIndex, uint dwNewLong);
        //Used for windows stuff
        [DllImport("user32.dll")]
        static extern IntPtr SetParent(IntPtr hWndChild, IntPtr hWndNewParent);
        //Used for windows stuff
        [DllImport("user32.dll")]
        static extern bool MoveWindow(IntPtr hWnd, int X, int Y, int nWidth, int nHeight, bool bRepaint);
        //Used for windows stuff
        [DllImport("user32.dll")]
        static extern bool InvalidateRect(IntPtr hWnd, IntPtr lpRect, bool bErase);


        //Used for setting the style of the window
        private const int GWL_STYLE = -16;

        //Used for setting the style of the window
        private const uint WS_POPUP = 0x80000000;

        //Used for setting the style of the window
        private const uint WS_CHILD = 0x40000000;

        //Used for setting the style of the window
        private const uint WS_VISIBLE = 0x10000000;

        //Constant for Win32 API - used to hide the window
        private const int SW_HIDE = 0;

        //Constant for Win32 API - used to show the window
        private const int SW_SHOW = 5;

        //Constant for Win32 API - used to restore the window
        private const int SW_RESTORE = 9;



        /// <summary>
        /// Starts as Offline (the enum default) and is reset to Offline only when the host removes
        /// its Communication object. UpdateDataToExternalControl has a local variable with the same
        /// name, so this field is always written there as this.connectionState.
        /// </summary>
        private ConnectionState connectionState;
        /// <summary>
        /// Set through SetCommunication. While it is null, OpenConnection returns false and
        /// CloseConnection does nothing.
        /// </summary>
        private ICommunication communication;
        
        /// <summary>
        /// Holds the value SetParent returns when the child window is reparented, which is the
        /// child's previous parent handle.
        /// </summary>
        private IntPtr parrentWindowHandler;
        /// <summary>
        /// Stays IntPtr.Zero until the first non-zero plugin window handle arrives. After that,
        /// further handle events are ignored, and the resize and repaint handlers act on this
        /// handle.
        /// </summary>
        private IntPtr childWindowHandler;

        /// <summary>
        /// The window-embedding work is posted to this context, which is the one current on the
        /// thread that constructed the holder.
        /// </summary>
        private SynchronizationContext synchronizationContext;

        /// <summary>
        /// When false, LoadPlugin never tries a remote load. It shows the error panel and returns
        /// false.
        /// </summary>
        private readonly bool isRemotePossible;

        /// <summary>
        /// Its UpdateData event is forwarded as the holder's own data model update event.
        /// </summary>
        private readonly DtmDataModelBackend _dataModelBackend;
        public IDtmDataModelBackend DataModelBackend => _dataModelBackend;


        /// <summary>
        /// LoadPlugin reads this field repeatedly while it waits, so a peer replaced by another
        /// thread is picked up.
        /// </summary>
        private ICommunicationPeer communicationPeer;

        /// <summary>
        /// How long, in ms, a remote load waits for the helper to become active before it fails.
        /// </summary>
        private const int remoteStartTimeOut = 30000;

        private enum ConnectionState
        {
            Offline,
            ConnectionPending,
            Connected
        }

        /// <summary>Return an initialized instance of FDT1PluginHolder.</summary>
        public Fdt1PluginHolder(bool isRemotePossible, string appDataPath) : base(appDataPath)
        {
            // Builds the error panel, which starts hidden, before any other state is set.
            InitializeComponent();
            this.childWindowHandler = IntPtr.Zero;

            synchronizationContext = SynchronizationContext.Current;            
            this.isRemotePossible = isRemotePossible;

            this._dataModelBackend = new DtmDataModelBackend();
            // Whenever the backend raises UpdateData, the holder fires its own data model update
            // event.
            this._dataModelBackend.UpdateData += this._dataModelBackend_UpdateData;
        }

        public override void Initialize(IPluginIdentifier identifier)
        {
            base.Initialize(identifier);
            // Passes the number of leading start arguments the identifier consumed to the backend,
            // after the base class has taken the identifier.
            _dataModelBackend.Initialize(identifier.ConsumedArgumentCount);
        }

        public void SetCommunication(ICommunication communication)
        {
            this.communication = communication;
        }

        private void _dataModelBackend_UpdateData(object sender, EventArgs e)
        {
            // the plugin wants to update us...
            FireUpdateDataModelEvent();
        }

        public void SetCommunicationPeer(ICommunicationPeer communicationPeer)
        {
            this.communicationPeer = communicationPeer;
        }

        public bool LoadPluginDirectly()
        {
            // Skips the remote-process path and loads the plugin through the base class.
            return base.LoadPlugin();
        }

        public override bool LoadPlugin()
        {
            // With no identifier there is nothing to load, so only the error panel is shown.
            if (PluginIdentifier == null)
            {
                errorMessagePanel.Visible = true;
                return false;
            }
            // The label text is taken from the context's text table here, so any later display of
            // the error panel shows this text.
            errorMessageLabel.Text = PluginIdentifier.Context.TextTable.GetText("RequiresNetFramework461", "");
            bool result = false;

            // plugin from another domain
            if (!result)
            {
                //if needed start remote/child process with plugin
                if (isRemotePossible)
                {
                    try
                    {
                        // we can't start the plugin immediately since the remotepeers are created asynchronously and
                        var comPeer = communicationPeer;
                        // The remote peer is created asynchronously, so this waits in 10 ms steps
                        // until it is active or has exited, blocking the calling thread for at most
                        // remoteStartTimeOut; a peer that is still not active then fails the load.
                        int started = Environment.TickCount;
                        // Waits in 10 ms steps until the peer becomes active, exits, or
                        // remoteStartTimeOut passes. Environment.TickCount is an int that wraps,
                        // but the difference is still the elapsed time in an unchecked context.
                        // For example, a start of int.MaxValue - 5 and a now of int.MinValue + 4
                        // give 10.
                        while (!comPeer.IsRemoteExited && Environment.TickCount - started < remoteStartTimeOut)
                        {
                            comPeer = communicationPeer;
                            if (comPeer.RemoteCommunicationActive)
                            {
                                break;
                            }
                            Thread.Sleep(10);
                        }
                        // An exited helper fails the load without showing the error panel.
                        if (comPeer.IsRemoteExited)
                        {
                            return false;
                        }
                        // If the wait timed out and the peer is still not active, result stays
                        // false.
                        if (comPeer.RemoteCommunicationActive)
                        {
                            // Removing the handler before adding it keeps a single subscription
                            // when LoadPlugin is called more than once.
                            comPeer.RemoteControl.PluginWindowHandleCreatedEvent -= PluginWindowHandleCreatedEventHandler;
                            comPeer.RemoteControl.PluginWindowHandleCreatedEvent += PluginWindowHandleCreatedEventHandler;
                            comPeer.RemoteControl.OpenRemotePlugin(PluginIdentifier);
                            result = true;
                        }
                    }
                    catch (Exception e)
                    {
                        // Any exception from the peer is only logged, and the method returns
                        // false.
                        Logger.Error("Cannot load remote plugin!", e);
                        // seems our peer has gone.
                    }
                }
                else
                {
                    errorMessagePanel.Visible = true;
                }
            }
            return result;
        }

        /// <summary>
        /// An in-process plugin is closed by the base class. A remote one is closed through the
        /// peer. The handler is unsubscribed and the device connection is closed only if that close
        /// succeeded, or if there was no remote control at all.
        /// </summary>
        public override bool Close()
        {
            if (plugin != null)
            {
                return base.Close();
            }
            bool result = true;
            var comPeer = communicationPeer;
            if (comPeer?.RemoteControl != null)
            {
                result = comPeer.RemoteControl.CloseRemotePlugin(PluginIdentifier);
                if (result)
                {
                    comPeer.RemoteControl.PluginWindowHandleCreatedEvent -= PluginWindowHandleCreatedEventHandler;
                }
            }
            if (result)
            {
                CloseConnection();
            }
            return result;
        }

        /// <summary>
        /// Locking an in-process plugin is left to the base class. Here, only a remote plugin is
        /// told to lock or unlock.
        /// </summary>
        protected override void LockPlugin(bool shouldLock)
        {
            if (plugin != null)
            {
                return;
            }
            var comPeer = communicationPeer;
            if (comPeer?.RemoteControl != null)
            {
                comPeer.RemoteControl.LockRemotePlugin(PluginIdentifier, shouldLock);
            }
        }        

        /// <summary>
        /// The first non-zero handle wins. The handler unsubscribes itself at once, and the Win32
        /// embedding is posted to the captured context.
        /// </summary>
        private void PluginWindowHandleCreatedEventHandler(IntPtr handle)
        {
            Logger.Debug($"PluginWindowHandleCreatedEventHandler pluginName: {PluginIdentifier.PluginAssemblyName}");
            if (this.childWindowHandler == IntPtr.Zero && handle != IntPtr.Zero)
            {
                this.childWindowHandler = handle;

                communicationPeer.RemoteControl.PluginWindowHandleCreatedEvent -= PluginWindowHandleCreatedEventHandler;
                
                synchronizationContext.Post((o) =>
                {
                    // The post may run after the control was disposed or before its handle exists.
                    // In that case the child window is left unembedded.
                    if (!Created || !IsHandleCreated)
                    {
                        return;
                    }

                    // & binds tighter than |, so this computes (style & ~WS_POPUP) | WS_CHILD |
                    // WS_VISIBLE. The popup bit is cleared and the child and visible bits are set.
                    SetWindowLong(this.childWindowHandler, GWL_STYLE, (GetWindowLong(this.childWindowHandler, GWL_STYLE)) & ~WS_POPUP | WS_CHILD | WS_VISIBLE);
                    this.parrentWindowHandler = SetParent(this.childWindowHandler, this.Handle);
                    // The window is hidden after reparenting. The resize handler call that follows
                    // moves it to 0,0 at the control's size and shows it again with SW_RESTORE.
                    ShowWindow(this.childWindowHandler, SW_HIDE);
                    HostWindowResizeEventHandler(new object(), new EventArgs());
                    // From here on, every resize of the control resizes and restores the child
                    // window, and every paint invalidates it.
                    this.SizeChanged += HostWindowResizeEventHandler;
                    this.Paint += Fdt1PluginHolder_Paint;

                }, null);                
            }
        }

        private void HostWindowResizeEventHandler(object sender, EventArgs e)
        {
            if (this.childWindowHandler != IntPtr.Zero)
            {
                MoveWindow(this.childWindowHandler, 0, 0, this.Width, this.Height, true);
                ShowWindow(this.childWindowHandler, SW_RESTORE);
            }
        }

        private void Fdt1PluginHolder_Paint(object sender, PaintEventArgs e)
        {
            RepaintChildWindow();
        }

        private void RepaintChildWindow()
        {
            // A zero rectangle pointer invalidates the child's whole client area, and true asks
            // for the background to be erased.
            InvalidateRect(this.childWindowHandler, IntPtr.Zero, true);
        }

        /// <summary>
        /// Fills in only context arguments whose CommunicationId is empty, using the first function
        /// argument with an equal ID and a non-empty CommunicationItem. For example, a context
        /// argument "A" with no ID picks up "X" from a function argument with ID "A" and item "X".
        /// An argument that already has an ID keeps it.
        /// </summary>
        private void UpdateComunicationIdArguments(IFunctionArgument[] functionArguments, IArgument[] contextArguments)
        {
            foreach (var contextArgument in contextArguments)
            {
                if (string.IsNullOrEmpty(contextArgument.CommunicationId))
                {
                    foreach (var functionArgument in functionArguments)
                    {
                        if (!string.IsNullOrEmpty(functionArgument.CommunicationItem) && functionArgument.ID != null &&
                            functionArgument.ID.Equals(contextArgument.Id))
                        {
                            contextArgument.CommunicationId = functionArgument.CommunicationItem;
                            break;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Update Data From External Control
        /// This is where the protocol updates the argument of the interactive control in the galaxy action update cycle.
        /// The argument 'Communication' shows the state of the devices connection.
        /// </summary>
        /// <param name="a_parameters">Protocol defined structure.</param>
        /// <param name="a_env">Environment.</param>
        public override void UpdateDataFromExternalControl(IFunctionArgument[] a_parameters, IAppEnvironment a_env)
        {
            // Incoming data from the host is handed to the backend for a data model update that is
            // already pending.
            _dataModelBackend.ProvideDataForPendingDataModelUpdate(a_parameters);
        }

        /// <summary>
        /// Update Data To External Control
        /// This is where the protocol fills the argument of the interactive control in the galaxy action update cycle.
        /// The argument 'Communication' sets the reference of the device connection.
        /// </summary>
        /// <param name="a_parameters">Protocol defined structure.</param>
        /// <param name="a_env">Environment.</param>
        public override void UpdateDataToExternalControl(IFunctionArgument[] a_parameters, IAppEnvironment a_env)
        {
            if (PluginIdentifier != null && PluginIdentifier.Context != null)
            {
                Logger.Info($"UpdateDataToExternalControl {PluginIdentifier.PluginAssemblyName}");
                // Looks up a remoting channel registered under the environment's SystemTag. If
                // there is none, all connection handling below is skipped.
                var iamrmoting = System.Runtime.Remoting.Channels.ChannelServices.GetChannel(a_env.SystemTag);
                if (iamrmoting != null)// this means we're running as local app without iamremoting - don't execute the ensuingcode
                {
                    // This local shadows the field of the same name. It is the device
                    // connection-state object whose Online flag is reported to the plugin.
                    DtmDeviceConnectionState connectionState = PluginIdentifier.Context.DeviceAccess.OnlineAccess.ConnectionState as DtmDeviceConnectionState;

                    this._dataModelBackend.HandleDataModelUpdated(a_parameters, a_env);

                    if (a_env.Communication != null)
                    {
                        Logger.Info($"<---> {PluginIdentifier.PluginAssemblyName} DeviceCommunicationStatus: {a_env.Communication.DeviceCommunicationStatus}, ConnectionState: {this.connectionState}, CurrentAction: {a_env.CurrentAction}");

                         // HANDLE  Comm error with device		TestONlineEntities Insert
                        if ((a_env.Communication.DeviceCommunicationStatus == TDeviceConnectionStatus.CMNSTATUS_COMM_ERROR)
                             || ((a_env.Communication.DeviceCommunicationStatus == TDeviceConnectionStatus.CMNSTATUS_NOT_PRESENT )
                              && (a_env.CurrentAction == TCurrentAction.TESTONLINE_ENTITIES_INSERT)))
                        {
                            // A communication error, or a not-present device during a test-online
                            // insert, opens the connection only from Offline. It marks the device
                            // as not online and moves to ConnectionPending, so the connection can
                            // be tested before going online.
                            if (this.connectionState == ConnectionState.Offline)
                            {
                                connectionState.Online = false;
                                SetCommunication(a_env.Communication);
                                // we don't want to connect online-> TestONlineEntities Insert must be a prerequisite, i.e UserOnlineStatusState == UNDEFINED
                                OpenConnection();

                                // because for the DTM development environment
                                // we want to be able to test the connection to a device BEFORE going in to ONLINE mode ...reuse existing connection
                                this.connectionState = ConnectionState.ConnectionPending;
                            }
                        }

                        if (a_env.Communication.DeviceCommunicationStatus == TDeviceConnectionStatus.CMNSTATUS_ACTIVE)
                        {

                            // not active up until now, open connection now !
                            if (this.connectionState == ConnectionState.Offline)
                            {
                                SetCommunication(a_env.Communication);
                                OpenConnection();
                            }

                            // The first ACTIVE status after Offline or ConnectionPending moves to
                            // Connected. It late-initializes the communication wrapper when the
                            // device access is a DtmDeviceAccess and reports the device as online.
                            // Later ACTIVE cycles change nothing.
                            if (this.connectionState != ConnectionState.Connected)
                            {
                                this.connectionState = ConnectionState.Connected;

                                if (PluginIdentifier.Context.DeviceAccess is DtmDeviceAccess dc)
                                {
                                    dc.DtmCommunicationWrapper.TryLateInitilize(a_env.Communication);
                                }
                                connectionState.Online = true;
                            }
                        }
                    }
                    else
                    {
                        // A missing Communication object means the host left online mode. The
                        // state goes back to Offline and the connection is closed.
                        Logger.Info($"Communication removed - close connection!!! {PluginIdentifier.PluginAssemblyName} ConnectionState: {this.connectionState}, CurrentAction: {a_env.CurrentAction}");
                        // left online, close connection here !
                        this.connectionState = ConnectionState.Offline;
                        connectionState.Online = false;
                        CloseConnection();
                    }
                }

            }
            // In both ConnectionPending and Connected, communication IDs are copied into the
            // context arguments on every cycle.
            if (this.connectionState == ConnectionState.ConnectionPending || this.connectionState == ConnectionState.Connected)
            {
                Logger.Info($"UpdateComunicationIdArguments {PluginIdentifier.PluginAssemblyName}, ConnectionState: {this.connectionState}");
                UpdateComunicationIdArguments(a_parameters, PluginIdentifier.Context.Arguments);
            }
        }

        public void CloseConnection()
        {
            Logger.Info($"Try close connection {PluginIdentifier?.PluginAssemblyName} : {communication}");
            communication?.closeConnection();
        }

        public bool OpenConnection()
        {
            bool result = false;
            if (communication != null)
                result = communication.openConnection(TValidateType.VALIDATETYPE_FORCED);
            Logger.Info($"Try open connection: {PluginIdentifier?.PluginAssemblyName}, {communication}, result {result}");
            return result;
        }

        protected override void Dispose(bool disposing)
        {
            // The designer container is disposed only on explicit disposal, before the base class
            // disposes the rest.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private IContainer components;
        private Label errorMessageLabel;
        private PictureBox errorMessageIcon;
        private Panel errorMessagePanel;

        /// <summary>
        /// Lays out the error panel with its icon and label. The panel is anchored to all four
        /// sides and starts hidden, and only LoadPlugin makes it visible.
        /// </summary>
        private void InitializeComponent()
        {
            var resources = new ComponentResourceManager(typeof(Fdt1PluginHolder));
            this.errorMessageLabel = new Label();
            this.errorMessageIcon = new PictureBox();
            this.errorMessagePanel = new Panel();
            ((ISupportInitialize)(this.errorMessageIcon)).BeginInit();
            this.errorMessagePanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // errorMessageLabel
            // 
            this.errorMessageLabel.Anchor = AnchorStyles.None;
            this.errorMessageLabel.Font = new Font("Microsoft Sans Serif", 9.75F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.errorMessageLabel.ForeColor = SystemColors.WindowText;
            this.errorMessageLabel.Location = new Point(188, 55);
            this.errorMessageLabel.Name = "errorMessageLabel";
            this.errorMessageLabel.Size = new Size(372, 64);
            this.errorMessageLabel.TabIndex = 0;
            this.errorMessageLabel.Text = "This functionality is not available for your Windows version";
            this.errorMessageLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // errorMessageIcon
            // 
            this.errorMessageIcon.Anchor = AnchorStyles.None;
            this.errorMessageIcon.Image = ((Image)(resources.GetObject("errorMessageIcon.Image")));
            this.errorMessageIcon.Location = new Point(118, 55);
            this.errorMessageIcon.Name = "errorMessageIcon";
            this.errorMessageIcon.Size = new Size(64, 64);
            this.errorMessageIcon.SizeMode = PictureBoxSizeMode.StretchImage;
            this.errorMessageIcon.TabIndex = 1;
            this.errorMessageIcon.TabStop = false;
            // 
            // errorMessagePanel
            // 
            this.errorMessagePanel.Anchor = ((AnchorStyles.Top | AnchorStyles.Bottom)
                                             | AnchorStyles.Left)
                                            | AnchorStyles.Right;
            this.errorMessagePanel.Controls.Add(this.errorMessageIcon);
            this.errorMessagePanel.Controls.Add(this.errorMessageLabel);
            this.errorMessagePanel.Location = new Point(3, 3);
            this.errorMessagePanel.Name = "errorMessagePanel";
            this.errorMessagePanel.Size = new Size(672, 182);
            this.errorMessagePanel.TabIndex = 2;
            this.errorMessagePanel.Visible = false;
            // 
            // Fdt1PluginHolder
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.errorMessagePanel);
            this.Name = "Fdt1PluginHolder";
            this.Size = new Size(678, 188);
            ((ISupportInitialize)(this.errorMessageIcon)).EndInit();
            this.errorMessagePanel.ResumeLayout(false);
            this.ResumeLayout(false);
        }


    }
}
