/*
 * Sets up a user control for simulating an analog input: it builds the view model, fills captions
 * from the text table and binds every field to that view model. Initialize must be called once
 * after construction. It creates the view model, handing it this control, and then runs
 * InitializeUI, which applies colors, captions and data bindings in that order. After that, the
 * write button passes control to the view model, and changing the target mode turns the two value
 * panels on or off.
 */
using System;
using System.Windows.Forms;
using Simulation.Business.Interfaces;
using Simulation.UI.WinForms.ViewModels;
using Simulation.UI.WinForms.ViewModels.Interfaces;
using HMI.Core.Infrastructure.Interfaces;
using Simulation.UI.WinForms.Styles;

namespace Simulation.UI.WinForms.Controls.Profibus
{
    /// <summary>
    /// UserControl, to simulate Profibus analog inputs
    /// </summary>
    public partial class ProfibusAIUI : UserControl, IProfibusAIUI
    {
        #region Constants

        /// <summary>
        /// Used twice: for the top heading and for the caption next to the simulation-enabled combo
        /// box.
        /// </summary>
        private const string KeySimulation = "Simulation.Profibus.Simulation";

        private const string KeySimulationData = "Simulation.Profibus.SimulationData";
        /// <summary>
        /// The value, quality and status keys each caption two labels, one in the simulation data
        /// panel and one in the analog input out panel.
        /// </summary>
        private const string KeyValue = "Simulation.Profibus.Value";
        private const string KeyQuality = "Simulation.Profibus.Quality";
        private const string KeyStatus = "Simulation.Profibus.Status";

        private const string KeyAnalogInputOut = "Simulation.Profibus.AnalogInputOut";

        private const string KeyAnalogInputConfiguration = "Simulation.Profibus.AnalogInputConfiguration";

        private const string KeyMode = "Simulation.Profibus.Mode";
        private const string KeyActual = "Simulation.Profibus.Actual";
        private const string KeyTarget = "Simulation.Profibus.Target";

        private const string KeyFailSafe = "Simulation.Profibus.FailSafe";
        private const string KeyFailSafeMode = "Simulation.Profibus.FailSafeMode";
        private const string KeyFailSafeValue = "Simulation.Profibus.FailSafeValue";

        private const string KeyScaling = "Simulation.Profibus.Scaling";
        private const string KeyPvScale = "Simulation.Profibus.PVScale";
        private const string KeyOutScale = "Simulation.Profibus.OutScale";
        /// <summary>
        /// The 0 and 100 keys are column headers shared by the PV scale row and the Out scale row
        /// below them.
        /// </summary>
        private const string KeyScale0 = "Simulation.Profibus.Scale0";
        private const string KeyScale100 = "Simulation.Profibus.Scale100";

        private const string KeyLimits = "Simulation.Profibus.Limits";
        private const string KeyHighLimits = "Simulation.Profibus.HighLimits";
        private const string KeyLowLimits = "Simulation.Profibus.LowLimits";
        private const string KeyWarnings = "Simulation.Profibus.Warnings";
        private const string KeyAlarms = "Simulation.Profibus.Alarms";

        private const string KeyWriteToDevice = "Simulation.Profibus.WriteToDevice";
        #endregion
        /// <summary>
        /// Stays null until Initialize assigns it, and the write-button handler dereferences it, so
        /// Initialize has to run before the control is used.
        /// </summary>
        private IProfibusAIViewModel viewModel;
        private Colors styleGuideColors = new Colors();
        public ProfibusAIUI()
        {
            // Builds the control tree and attaches the handlers for the target mode combo box and
            // the write button.
            InitializeComponent();
        }

        /// <summary>
        /// initialize user control with a view model an initial values
        /// </summary>
        /// <param name="viewModel">view model to manage the state of the view</param>
        /// <param name="textTable">texttable to get text for labes</param>
        private void InitializeUI(IProfibusAIViewModel viewModel, ITextTable textTable)
        {
            // background
            this.BackColor = this.styleGuideColors.BackColor;

            // Only these four headings get the separator color; the Mode, FailSafe, Scaling and
            // Limits headings keep their default background.
            lbl_Simulation.BackColor = styleGuideColors.SeparatorColor;
            lbl_SimulationData.BackColor = styleGuideColors.SeparatorColor;
            lbl_AnalogInputOut.BackColor = styleGuideColors.SeparatorColor;
            lbl_AnalogInputConfiguration.BackColor = styleGuideColors.SeparatorColor;

            // labels
            lbl_Simulation.Text = textTable.GetText(KeySimulation);

            // The same text table lookups run for every caption, so changing a key constant
            // changes only which caption text is shown.
            lbl_SimulationData.Text = textTable.GetText(KeySimulationData);
            lbl_SimValue.Text = textTable.GetText(KeyValue);
            lbl_SimQuality.Text = textTable.GetText(KeyQuality);
            lbl_SimStatus.Text = textTable.GetText(KeyStatus);
            lbl_SimEnabled.Text = textTable.GetText(KeySimulation);

            lbl_AnalogInputOut.Text = textTable.GetText(KeyAnalogInputOut);
            lbl_OutValue.Text = textTable.GetText(KeyValue);
            lbl_OutQuality.Text = textTable.GetText(KeyQuality);
            lbl_OutStatus.Text = textTable.GetText(KeyStatus);

            lbl_AnalogInputConfiguration.Text = textTable.GetText(KeyAnalogInputConfiguration);
            lbl_Mode.Text = textTable.GetText(KeyMode);
            lbl_ActualMode.Text = textTable.GetText(KeyActual);
            lbl_TargetMode.Text = textTable.GetText(KeyTarget);

            lbl_FailSafe.Text = textTable.GetText(KeyFailSafe);
            lbl_FailSafeMode.Text = textTable.GetText(KeyFailSafeMode);
            lbl_FailSafeValue.Text = textTable.GetText(KeyFailSafeValue);

            lbl_Scaling.Text = textTable.GetText(KeyScaling);
            lbl_PVScale.Text = textTable.GetText(KeyPvScale);
            lbl_OutScale.Text = textTable.GetText(KeyOutScale);
            lbl_Scale0.Text = textTable.GetText(KeyScale0);
            lbl_Scale100.Text = textTable.GetText(KeyScale100);

            lbl_Limits.Text = textTable.GetText(KeyLimits);
            lbl_HighLimits.Text = textTable.GetText(KeyHighLimits);
            lbl_LowLimits.Text = textTable.GetText(KeyLowLimits);
            lbl_Warnings.Text = textTable.GetText(KeyWarnings);
            lbl_Alarms.Text = textTable.GetText(KeyAlarms);

            btn_WriteToDevice.Text = textTable.GetText(KeyWriteToDevice);


            // bindings
            this.DataBindings.Add("Enabled", viewModel, "GUIEnabled");

            // The whole control is bound to GUIEnabled (the line above), and each panel has its
            // own Enabled binding. cbx_TargetMode_SelectedIndexChanged also sets these two panels'
            // Enabled directly, so whichever writes last determines the state.
            this.pnl_SimulationData.DataBindings.Add("Enabled", viewModel, "SimulationPanelEnabled");
            this.tbx_SimValue.DataBindings.Add("Text", viewModel, "SimulationValue");
            // The DataSource is assigned before SelectedIndex is bound, so the bound index refers
            // to an item that already exists in the list. The view model's SimulationQuality and
            // similar properties are therefore positions in these lists, not the values
            // themselves.
            this.cbx_SimQuality.DataSource = viewModel.QualityValues;
            this.cbx_SimQuality.DataBindings.Add("SelectedIndex", viewModel, "SimulationQuality");
            this.cbx_SimStatus.DataSource = viewModel.StatusValues;
            this.cbx_SimStatus.DataBindings.Add("SelectedIndex", viewModel, "SimulationStatus");
            this.cbx_SimEnabled.DataSource = viewModel.SimulationEnabledValues;
            this.cbx_SimEnabled.DataBindings.Add("SelectedIndex", viewModel, "SimulationEnabled");

            this.pnl_AnalogInputOut.DataBindings.Add("Enabled", viewModel, "AnalogInputPanelEnabled");
            this.tbx_OutValue.DataBindings.Add("Text", viewModel, "FunctionBlockOutValue");
            // The out-value section reuses the same quality and status lists as the simulation
            // section.
            this.cbx_OutQuality.DataSource = viewModel.QualityValues;
            this.cbx_OutQuality.DataBindings.Add("SelectedIndex", viewModel, "FunctionBlockOutQuality");
            this.cbx_OutStatus.DataSource = viewModel.StatusValues;
            this.cbx_OutStatus.DataBindings.Add("SelectedIndex", viewModel, "FunctionBlockOutStatus");

            // Actual and target mode share ModeValues. The actual-mode combo box is disabled in
            // the designer, so it only shows what the view model reports.
            this.cbx_ActualMode.DataSource = viewModel.ModeValues;
            this.cbx_ActualMode.DataBindings.Add("SelectedIndex", viewModel, "FunctionBlockActualMode");
            this.cbx_TargetMode.DataSource = viewModel.ModeValues;
            this.cbx_TargetMode.DataBindings.Add("SelectedIndex", viewModel, "FunctionBlockTargetMode");

            // The fail-safe, scaling and limit controls are all disabled in the designer, so these
            // bindings only display view model values.
            this.cbx_FailSafeMode.DataSource = viewModel.FailSafeModeValues;
            this.cbx_FailSafeMode.DataBindings.Add("SelectedIndex", viewModel, "FailSafeMode");
            this.tbx_FailSafeValue.DataBindings.Add("Text", viewModel, "FailSafeModeValue");

            // Each scale has a 0 and a 100 end: PVScaleMin/Max fill the PV row and OutScaleMin/Max
            // fill the Out row.
            this.tbx_PVScale0.DataBindings.Add("Text", viewModel, "PVScaleMin");
            this.tbx_PVScale100.DataBindings.Add("Text", viewModel, "PVScaleMax");
            this.tbx_OutScale0.DataBindings.Add("Text", viewModel, "OutScaleMin");
            this.tbx_OutScale100.DataBindings.Add("Text", viewModel, "OutScaleMax");

            // HiLim and LoLim go in the warnings column; HiHiLim and LoLoLim go in the alarms
            // column.
            this.tbx_HighWarning.DataBindings.Add("Text", viewModel, "HiLim");
            this.tbx_HighAlarm.DataBindings.Add("Text", viewModel, "HiHiLim");
            this.tbx_LowWarning.DataBindings.Add("Text", viewModel, "LoLim");
            this.tbx_LowAlarm.DataBindings.Add("Text", viewModel, "LoLoLim");

            // Unit labels: U1 (simulation value) and U4 (PV scale row) show the PV unit; U2, U3,
            // U5, U6 and U7 show the Out unit.
            this.lbl_U1.DataBindings.Add("Text", viewModel, "PVUnitValue");
            this.lbl_U2.DataBindings.Add("Text", viewModel, "OutUnitValue");
            this.lbl_U3.DataBindings.Add("Text", viewModel, "OutUnitValue");
            this.lbl_U4.DataBindings.Add("Text", viewModel, "PVUnitValue");
            this.lbl_U5.DataBindings.Add("Text", viewModel, "OutUnitValue");
            this.lbl_U6.DataBindings.Add("Text", viewModel, "OutUnitValue");
            this.lbl_U7.DataBindings.Add("Text", viewModel, "OutUnitValue");

        }

        /// <summary>
        /// Writing to the device is handled entirely by the view model; this control only forwards
        /// the click.
        /// </summary>
        private void btn_WriteToDevice_Click(object sender, EventArgs e)
        {
            this.viewModel.OnWriteSimulationValues();
        }

        /// <summary>
        /// SelectedIndexChanged can also fire when the DataSource or the binding sets the index,
        /// not only when the user makes a choice.
        /// </summary>
        private void cbx_TargetMode_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Index 0 enables only the simulation data panel, 1 enables only the analog input out
            // panel, and 2 disables both. Any other index, including -1 for no selection, leaves
            // both panels unchanged.
            switch (this.cbx_TargetMode.SelectedIndex)
            {
                case 0:
                    this.pnl_SimulationData.Enabled = true;
                    this.pnl_AnalogInputOut.Enabled = false;
                    break;
                case 1:
                    this.pnl_SimulationData.Enabled = false;
                    this.pnl_AnalogInputOut.Enabled = true;
                    break;
                case 2:
                    this.pnl_SimulationData.Enabled = false;
                    this.pnl_AnalogInputOut.Enabled = false;
                    break;
            }
        }
        /// <summary>
        /// initialize with simulation data
        /// </summary>
        /// <param name="business">business layer component</param>
        /// <param name="initData">simulation initialization data</param>
        /// <param name="textTable">row key text</param>
        /// <param name="env">environment</param>
        public void Initialize(IProfibusBL business, ProfibusAISimulationInitializationData initData,
                               ITextTable textTable, IEnvironment env)
        {
            // The view model receives this control as its last argument, so it is constructed
            // before any binding exists.
            this.viewModel = new ProfibusAIViewModel(business, initData, textTable, env, this);

            // Bindings are attached only after the view model exists, because InitializeUI reads
            // its value lists and binds to its properties.
            this.InitializeUI(this.viewModel, textTable);
        }

    }
}
