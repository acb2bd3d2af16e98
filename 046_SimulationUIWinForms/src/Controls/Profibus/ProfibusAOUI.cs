/*
 * Simulates a Profibus analog output block in a user control. Initialize builds the view model
 * from the business object, the init data, the text table, the environment and this control, and
 * then hands it to InitializeUI. InitializeUI sets the colors, fills every caption from the text
 * table and binds the controls to view model properties. After that, the write button passes user
 * input to the view model, and changing the target mode turns the output panel on or off.
 * Initialize must run before any click, because both handlers use the view model or its bindings.
 */
using System;
using System.Windows.Forms;

using HMI.Core.Infrastructure.Interfaces;
using Simulation.Business.Interfaces;
using Simulation.UI.WinForms.ViewModels;
using Simulation.UI.WinForms.ViewModels.Interfaces;

namespace Simulation.UI.WinForms.Controls.Profibus
{
    public partial class ProfibusAOUI : UserControl, IProfibusAOUI
    {
        /// <summary>
        /// Stays null until Initialize assigns it, so the click handler needs Initialize to have
        /// run first.
        /// </summary>
        private IProfibusAOViewModel viewModel = null;

        /// <summary>
        /// Supplies the background and separator colors that InitializeUI applies.
        /// </summary>
        private Styles.Colors styleGuideColors = new Styles.Colors();

        #region Textbausteine

        // General
        private const string KeySimulation = "Simulation.Profibus.Simulation";

        //Analog Output
        private const string KeyAnalogOutputOut = "Simulation.Profibus.AnalogOutputOut";
        /// <summary>
        /// InitializeUI passes each key to ITextTable.GetText. The texts set in the designer are
        /// only placeholders until then.
        /// </summary>
        private const string KeyValue = "Simulation.Profibus.Value";
        private const string KeyQuality = "Simulation.Profibus.Quality";
        private const string KeyStatus = "Simulation.Profibus.Status";

        // Analog Output Configuration
        private const string KeyAnalogOutputConfiguration = "Simulation.Profibus.AnalogOutputConfiguration";
        private const string KeyMode = "Simulation.Profibus.Mode";
        private const string KeyActual = "Simulation.Profibus.Actual";
        private const string KeyTarget = "Simulation.Profibus.Target";

        private const string KeyFailSafe = "Simulation.Profibus.FailSafe";
        private const string KeyFailSafeMode = "Simulation.Profibus.FailSafeMode";
        private const string KeyFailSafeValue = "Simulation.Profibus.FailSafeValue";
        private const string KeyScaling = "Simulation.Profibus.Scaling";

        /// <summary>
        /// Scale0 and Scale100 head the two text box columns, so each scaling row shows its low and
        /// high end values side by side.
        /// </summary>
        private const string KeyPvScale = "Simulation.Profibus.PVScale";
        private const string KeyOutScale = "Simulation.Profibus.OutScale";
        private const string KeyScale0 = "Simulation.Profibus.Scale0";
        private const string KeyScale100 = "Simulation.Profibus.Scale100";

        private const string KeyChannelSettings = "Simulation.Profibus.ChannelSettings";
        private const string KeyChannel = "Simulation.Profibus.Channel";

        //ProfibusAOUI
        private const string KeyWriteToDevice = "Simulation.Profibus.WriteToDevice";

        #endregion

        /// <summary>
        /// Only builds the controls. Nothing is colored, translated or bound until Initialize is
        /// called.
        /// </summary>
        public ProfibusAOUI()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Insert simualtion texts into form
        /// </summary>
        /// <param name="viewModel">Model with all objects</param>
        /// <param name="textTable">Simulation texts</param>
        private void InitializeUI(IProfibusAOViewModel viewModel, ITextTable textTable)
        {
            #region colors

            this.BackColor = styleGuideColors.BackColor;

            this.lbl_Simulation.BackColor = styleGuideColors.SeparatorColor;
            this.lbl_AnalogOutputOut.BackColor = styleGuideColors.SeparatorColor;
            this.lbl_AnalogOutputConfiguration.BackColor = styleGuideColors.SeparatorColor;

            #endregion

            #region simulation texts

            // General
            this.lbl_Simulation.Text = textTable.GetText(KeySimulation);

            //Analog Output
            this.lbl_AnalogOutputOut.Text = textTable.GetText(KeyAnalogOutputOut);
            this.lbl_OutValue.Text = textTable.GetText(KeyValue);
            this.lbl_OutQuality.Text = textTable.GetText(KeyQuality);
            this.lbl_OutStatus.Text = textTable.GetText(KeyStatus);

            // Analog Output Configuration
            this.lbl_AnalogOutputConfiguration.Text = textTable.GetText(KeyAnalogOutputConfiguration);
            this.lbl_Mode.Text = textTable.GetText(KeyMode);
            this.lbl_ActualMode.Text = textTable.GetText(KeyActual);
            this.lbl_TargetMode.Text = textTable.GetText(KeyTarget);
            this.lbl_FailSafe.Text = textTable.GetText(KeyFailSafe);
            this.lbl_FailSafeMode.Text = textTable.GetText(KeyFailSafeMode);
            this.lbl_FailSafeValue.Text = textTable.GetText(KeyFailSafeValue);
            this.lbl_Scaling.Text = textTable.GetText(KeyScaling);

            this.lbl_PVScale.Text = textTable.GetText(KeyPvScale);
            this.lbl_OutScale.Text = textTable.GetText(KeyOutScale);
            this.lbl_Scale0.Text = textTable.GetText(KeyScale0);
            this.lbl_Scale100.Text = textTable.GetText(KeyScale100);

            this.lbl_ChannelSettings.Text = textTable.GetText(KeyChannelSettings);
            this.lbl_Channel.Text = textTable.GetText(KeyChannel);

            //ProfibusAOUI
            this.btn_WriteToDevice.Text = textTable.GetText(KeyWriteToDevice);

            #endregion

            #region bind logic controls

            // Binding the whole control's Enabled to GUIEnabled lets the view model disable every
            // child at once, because a disabled container disables its children.
            this.DataBindings.Add("Enabled", viewModel, "GUIEnabled");

            // Analog Output
            this.pnl_AnalogOutputOut.DataBindings.Add("Enabled", viewModel, "AnalogOutputOutPanelEnabled");

            this.tbx_OutValue.DataBindings.Add("Text", viewModel, "AOValue");
            // In each combo box pair, DataSource is set before the SelectedIndex binding. This way
            // the list already has items when the bound index is first pushed in; an index pushed
            // onto an empty list would be out of range.
            this.cbx_OutQuality.DataSource = viewModel.QualityValues;
            this.cbx_OutQuality.DataBindings.Add("SelectedIndex", viewModel, "AOQuality");
            this.cbx_OutStatus.DataSource = viewModel.StatusValues;
            this.cbx_OutStatus.DataBindings.Add("SelectedIndex", viewModel, "AOStatus");

            // Analog Output Configuration
            this.cbx_ActualMode.DataSource = viewModel.ModeValues;
            this.cbx_ActualMode.DataBindings.Add("SelectedIndex", viewModel, "ActualMode");
            // ModeValues builds a new array on every get, so actual and target each get their own
            // list and CurrencyManager, and a position change in one does not move the other.
            this.cbx_TargetMode.DataSource = viewModel.ModeValues;
            this.cbx_TargetMode.DataBindings.Add("SelectedIndex", viewModel, "TargetMode");
            this.cbx_FailSafeMode.DataSource = viewModel.FailSafeModeValues;
            this.cbx_FailSafeMode.DataBindings.Add("SelectedIndex", viewModel, "FailSafeMode");
            // The fail-safe, scaling, channel and actual mode controls are disabled in the
            // designer, so these bindings only display view model values. The user can edit only
            // the output value, quality, status and target mode.
            this.tbx_FailSafeValue.DataBindings.Add("Text", viewModel, "FailSafeValue");

            this.tbx_PVScale0.DataBindings.Add("Text", viewModel, "PVScaleMin");
            this.tbx_PVScale100.DataBindings.Add("Text", viewModel, "PVScaleMax");
            this.tbx_OutScale0.DataBindings.Add("Text", viewModel, "OutScaleMin");
            this.tbx_OutScale100.DataBindings.Add("Text", viewModel, "OutScaleMax");

            this.cbx_Channel.DataSource = viewModel.ChannelValues;
            this.cbx_Channel.DataBindings.Add("SelectedIndex", viewModel, "Channel");

            // The unit labels sit beside the output value (U1), the fail-safe value (U2) and the
            // out scale row (U4), and these take AOUnitValue. U3 sits beside the PV scale row and
            // takes ChannelUnitValue.
            this.lbl_U1.DataBindings.Add("Text", viewModel, "AOUnitValue");
            this.lbl_U2.DataBindings.Add("Text", viewModel, "AOUnitValue");
            this.lbl_U3.DataBindings.Add("Text", viewModel, "ChannelUnitValue");
            this.lbl_U4.DataBindings.Add("Text", viewModel, "AOUnitValue");

            #endregion
        }

        /// <summary>
        /// Initialise logic business object for this tab, build view model and initialise view
        /// </summary>
        /// <param name="business">Logic business object for all tabs</param>
        /// <param name="initData">Initialisation data</param>
        /// <param name="textTable">Simulation texts</param>
        public void Initialize(IProfibusBL business, ProfibusAOSimulationInitializationData initData, ITextTable textTable, IEnvironment env)
        {
            // The view model is created before InitializeUI because every binding uses it as its
            // source. The control passes itself in as the view model's view. Calling Initialize a
            // second time would add a second binding to the same properties, which WinForms
            // rejects with an ArgumentException.
            this.viewModel = new ProfibusAOViewModel(business, initData, textTable , env, this);
            this.InitializeUI(viewModel, textTable);
        }

        /// <summary>
        /// Call ViewModel, when button write to device is pressed and transmit all user inputs to the physical device
        /// </summary>
        /// <param name="sender">Control, that has sent the click event</param>
        /// <param name="e">Event data</param>
        private void btn_WriteToDevice_Click(object sender, EventArgs e)
        {
            // Writing is left entirely to the view model. If this runs before Initialize,
            // viewModel is null and the call throws a NullReferenceException.
            viewModel.OnWriteSimulationValues();
        }

        private void cbx_TargetMode_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Index 1 enables the output panel, while indexes 0 and 2 disable it. Any other index,
            // such as -1 when nothing is selected, leaves the panel as it was. For example,
            // choosing the second entry makes the value, quality and status inputs editable. The
            // panel's Enabled is also bound to AnalogOutputOutPanelEnabled, so both this handler
            // and that binding set it.
            switch (this.cbx_TargetMode.SelectedIndex)
            {
                case 0:
                    this.pnl_AnalogOutputOut.Enabled = false;
                    break;
                case 1:
                    this.pnl_AnalogOutputOut.Enabled = true;
                    break;
                case 2:
                    this.pnl_AnalogOutputOut.Enabled = false;
                    break;
            }

        }
    }
}
