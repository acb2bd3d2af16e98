/*
 * A WinForms user control for viewing and editing simulated totalizer values: the output value
 * with its quality and status, the actual and target mode, the fail-safe settings, the totalizer
 * function and mode, and the warning and alarm limits. After construction, Initialize must be
 * called. It creates the view model, giving it this control, and then InitializeUI colours the
 * headings, loads their captions from the text table and binds each editor to a view model
 * property. Combo boxes bind SelectedIndex, so the view model holds positions in its value lists
 * rather than the items themselves. The write button hands off to the view model, and choosing a
 * target mode enables or disables the totalizer panel.
 */
using Simulation.UI.WinForms.ViewModels;
using Simulation.UI.WinForms.ViewModels.Interfaces;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Simulation.UI.WinForms.Controls.Profibus
{
	/// <summary>
	/// Simulation-UI for IBUS TOT module
	/// </summary>
	/// <version>1.20.0.0</version>
	public class ProfibusTOTUI : UserControl, IProfibusTOTUI
	{
		#region constants

		/// <summary>
		/// Text table keys read only by InitializeUI, one for each caption; a key missing from the
		/// table gives whatever GetText returns for the empty default passed with it.
		/// </summary>
		private const string KeySimulation = "Simulation.Profibus.Simulation";
		private const string KeyTotalizer = "Simulation.Profibus.Totalizer";
		private const string KeyValue = "Simulation.Profibus.Value";
		private const string KeyQuality = "Simulation.Profibus.Quality";
		private const string KeyStatus = "Simulation.Profibus.Status";

		private const string KeyTotalizerConfiguration = "Simulation.Profibus.TotalizerConfiguration";
		private const string KeyMode = "Simulation.Profibus.Mode";
		private const string KeyActual = "Simulation.Profibus.Actual";
		private const string KeyTarget = "Simulation.Profibus.Target";
		private const string KeyFailSafe = "Simulation.Profibus.FailSafe";
		private const string KeyFailSafeMode = "Simulation.Profibus.FailSafeMode";
		private const string KeyFailSafeValue = "Simulation.Profibus.FailSafeValue";
		private const string KeyLimits = "Simulation.Profibus.Limits";
		private const string KeyHighLimits = "Simulation.Profibus.HighLimits";
		private const string KeyLowLimits = "Simulation.Profibus.LowLimits";
		private const string KeyWarnings = "Simulation.Profibus.Warnings";
		private const string KeyAlarms = "Simulation.Profibus.Alarms";
		private const string KeyWriteToDevice = "Simulation.Profibus.WriteToDevice";

		private const string KeySettings = "Simulation.Profibus.Settings";
		private const string KeyTotalizerFunction = "Simulation.Profibus.TotalizerFunction";
		private const string KeyTotalizerMode = "Simulation.Profibus.TotalizerMode";

		#endregion

		#region Members

		/// <summary>
		/// Null until Initialize assigns it; btn_WriteToDevice_Click dereferences it, so a click
		/// before Initialize runs would throw.
		/// </summary>
		private IProfibusTOTViewModel viewModel;

		/// <summary>
		/// Supplies the back colour of the control and the separator colour of three headings in
		/// InitializeUI.
		/// </summary>
		private Simulation.UI.WinForms.Styles.Colors styleGuideColors = new Simulation.UI.WinForms.Styles.Colors();

        #endregion

        #region C'tors

        /// <summary>
        /// Standard Constructor
        /// </summary>
        /// <version>1.20.0.0</version>
        public ProfibusTOTUI()
		{
			// Only builds and lays out the controls; captions and bindings wait for Initialize,
			// because the view model does not exist yet.
			InitializeComponent();
		}
        #endregion

        #region private Methods

    /// <summary>
    /// The viewModel parameter hides the field of the same name; Initialize passes the field
    /// itself, so both refer to the same object.
    /// </summary>
    private void InitializeUI(IProfibusTOTViewModel viewModel, HMI.Core.Infrastructure.Interfaces.ITextTable textTable)
		{
            //Set Default Style Values
            BackColor = styleGuideColors.BackColor;
            // Only these three headings get the separator colour; the sub-headings such as
            // lbl_Mode and lbl_Limits keep the default.
            lbl_Simulation.BackColor = styleGuideColors.SeparatorColor;
            lbl_Totalizer.BackColor = styleGuideColors.SeparatorColor;
			lbl_TotalizerConfiguration.BackColor = styleGuideColors.SeparatorColor;

			// Texts
			lbl_Simulation.Text = textTable.GetText(KeySimulation, "");
			lbl_Totalizer.Text = textTable.GetText(KeyTotalizer, "");

			lbl_OutValue.Text = textTable.GetText(KeyValue, "");
			lbl_OutQuality.Text = textTable.GetText(KeyQuality, "");
			lbl_OutStatus.Text = textTable.GetText(KeyStatus, "");

			lbl_TotalizerConfiguration.Text = textTable.GetText(KeyTotalizerConfiguration, "");

			lbl_Mode.Text = textTable.GetText(KeyMode, "");
			lbl_ActualMode.Text = textTable.GetText(KeyActual, "");
			lbl_TargetMode.Text = textTable.GetText(KeyTarget, "");
			lbl_FailSafe.Text = textTable.GetText(KeyFailSafe, "");
			lbl_FailSafeMode.Text = textTable.GetText(KeyFailSafeMode, "");
			lbl_FailSafeValue.Text = textTable.GetText(KeyFailSafeValue, "");

			lbl_Settings.Text = textTable.GetText(KeySettings, "");
			lbl_TotFunction.Text = textTable.GetText(KeyTotalizerFunction, "");
			lbl_TotMode.Text = textTable.GetText(KeyTotalizerMode, "");

			lbl_Limits.Text = textTable.GetText(KeyLimits, "");
			lbl_HighLimits.Text = textTable.GetText(KeyHighLimits, "");
			lbl_LowLimits.Text = textTable.GetText(KeyLowLimits, "");
			lbl_Warnings.Text = textTable.GetText(KeyWarnings, "");
			lbl_Alarms.Text = textTable.GetText(KeyAlarms, "");

			btn_WriteToDevice.Text = textTable.GetText(KeyWriteToDevice, "");


			// Databindings
			this.DataBindings.Add("Enabled", viewModel, "GUIEnabled");
			// cbx_TargetMode_SelectedIndexChanged also sets this panel's Enabled directly, so both
			// the binding and the handler control it.
			pnl_Totalizer.DataBindings.Add("Enabled", viewModel, "TotalizerPanelEnabled");

			tbx_OutValue.DataBindings.Add("Text", viewModel, "TotalizerValue");
			// The list is assigned before the SelectedIndex binding so the bound index has items
			// to select; ComboBox throws for an index below -1 or at or past the item count.
			cbx_OutQuality.DataSource = viewModel.QualityValues;
			cbx_OutQuality.DataBindings.Add("SelectedIndex", viewModel, "TotalizerQuality");
			cbx_OutStatus.DataSource = viewModel.StatusValues;
			cbx_OutStatus.DataBindings.Add("SelectedIndex", viewModel, "TotalizerStatus");

			// Both mode combo boxes draw items from ModeValues, so a given index names the same
			// mode in each.
			cbx_ActualMode.DataSource = viewModel.ModeValues;
			cbx_ActualMode.DataBindings.Add("SelectedIndex", viewModel, "ActualMode");
			cbx_TargetMode.DataSource = viewModel.ModeValues;
			cbx_TargetMode.DataBindings.Add("SelectedIndex", viewModel, "TargetMode");
			cbx_FailSafeMode.DataSource = viewModel.FailSafeModeValues;
			cbx_FailSafeMode.DataBindings.Add("SelectedIndex", viewModel, "FailSafeMode");
			tbx_FailSafeValue.DataBindings.Add("Text", viewModel, "FailSafeValue");

			cbx_TotFunction.DataSource = viewModel.TotalizerFunctionValues;
			cbx_TotFunction.DataBindings.Add("SelectedIndex", viewModel, "TotalizerFunction");
			cbx_TotMode.DataSource = viewModel.TotalizerModeValues;
			cbx_TotMode.DataBindings.Add("SelectedIndex", viewModel, "TotalizerMode");

			// The designer disables these four boxes, and nothing here enables them, so they only
			// show the view model's limits.
			tbx_HighWarning.DataBindings.Add("Text", viewModel, "HiLim");
			tbx_HighAlarm.DataBindings.Add("Text", viewModel, "HiHiLim");
			tbx_LowWarning.DataBindings.Add("Text", viewModel, "LoLim");
			tbx_LowAlarm.DataBindings.Add("Text", viewModel, "LoLoLim");

			// The four unit labels sit beside the totalizer value, the fail-safe value and the
			// high and low limit rows, and each shows the same TotUnitValue text.
			lbl_U1.DataBindings.Add("Text", viewModel, "TotUnitValue");
			lbl_U2.DataBindings.Add("Text", viewModel, "TotUnitValue");
			lbl_U3.DataBindings.Add("Text", viewModel, "TotUnitValue");
			lbl_U4.DataBindings.Add("Text", viewModel, "TotUnitValue");
		}

		#endregion

		#region Event Handlers

		/// <summary>
		/// Button Click-Event : write all data to device
		/// </summary>
		/// <version>1.10.0.0</version>
		private void btn_WriteToDevice_Click(object sender, EventArgs e)
		{
			// Reads nothing from the controls here; the values reach the view model through the
			// bindings set up in InitializeUI.
			this.viewModel.OnWriteSimulationValues();
		}

		/// <summary>
		/// Target mode changed : enable the totalizer panel only for the second mode
		/// </summary>
		private void cbx_TargetMode_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Index 1 enables the value, quality and status editors, while 0 and 2 disable them.
			// Any other index, including -1 for no selection, leaves the panel as it was. The
			// handler also runs when InitializeUI assigns DataSource or the binding sets
			// SelectedIndex, so the panel state follows the initial target mode. For example, a
			// bound TargetMode of 1 leaves the panel enabled.
			switch (cbx_TargetMode.SelectedIndex)
			{
				case 0:
					pnl_Totalizer.Enabled = false;
					break;
				case 1:
					pnl_Totalizer.Enabled = true;
					break;
				case 2:
					pnl_Totalizer.Enabled = false;
					break;
			}
		}

        #endregion

        #region public Interface Methods for IProfibusUI

        /// <summary>
        /// initialize UI
        /// </summary>
        /// <version>1.10.0.0</version>
        public void Initialize(Business.Interfaces.IProfibusBL business, ProfibusTOTSimulationInitializationData initData, HMI.Core.Infrastructure.Interfaces.ITextTable textTable, HMI.Core.Infrastructure.Interfaces.IEnvironment env)
        {
            // The view model is created first because every binding in InitializeUI needs it;
            // passing this gives it a reference back to the control.
            this.viewModel = new ProfibusTOTViewModel(business, initData, textTable, env, this);
            InitializeUI(viewModel, textTable);
        }

		#endregion

		#region Overrides

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <version>1.10.0.0</version>
		protected override void Dispose(bool disposing)
		{
			// components is only disposed when it was assigned and disposal comes from Dispose()
			// rather than the finalizer.
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			// Always runs, so the base control and its child controls are released even when
			// components is null.
			base.Dispose(disposing);
		}

		#endregion

		#region Windows Form Designer generated code

		/// <summary>
		/// In the layout, pnl_Totalizer holds the output editors. panel3 holds the configuration
		/// area: panel4 sits on the left with mode above settings, and panel5 fills the rest with
		/// fail-safe above limits.
		/// </summary>
		private IContainer components;
		private System.Windows.Forms.Label lbl_Simulation;
		private System.Windows.Forms.Panel pnl_Totalizer;
		private System.Windows.Forms.Label lbl_U1;
		private System.Windows.Forms.ComboBox cbx_OutStatus;
		private System.Windows.Forms.Label lbl_OutStatus;
		private System.Windows.Forms.ComboBox cbx_OutQuality;
		private System.Windows.Forms.Label lbl_OutQuality;
		private System.Windows.Forms.TextBox tbx_OutValue;
		private System.Windows.Forms.Label lbl_OutValue;
		private System.Windows.Forms.Label lbl_Totalizer;
		private System.Windows.Forms.Panel panel3;
		private System.Windows.Forms.Panel panel5;
		private System.Windows.Forms.Panel pnl_Limits;
		private System.Windows.Forms.Label lbl_U4;
		private System.Windows.Forms.Label lbl_U3;
		private System.Windows.Forms.Label lbl_Alarms;
		private System.Windows.Forms.Label lbl_Warnings;
		private System.Windows.Forms.TextBox tbx_LowAlarm;
		private System.Windows.Forms.TextBox tbx_LowWarning;
		private System.Windows.Forms.Label lbl_LowLimits;
		private System.Windows.Forms.TextBox tbx_HighAlarm;
		private System.Windows.Forms.TextBox tbx_HighWarning;
		private System.Windows.Forms.Label lbl_HighLimits;
		private System.Windows.Forms.Label lbl_Limits;
		private System.Windows.Forms.Panel pnl_FailSafe;
		private System.Windows.Forms.Label lbl_U2;
		private System.Windows.Forms.ComboBox cbx_FailSafeMode;
		private System.Windows.Forms.Label lbl_FailSafe;
		private System.Windows.Forms.Label lbl_FailSafeMode;
		private System.Windows.Forms.TextBox tbx_FailSafeValue;
		private System.Windows.Forms.Label lbl_FailSafeValue;
		private System.Windows.Forms.Panel panel4;
		private System.Windows.Forms.Panel pnl_Settings;
		private System.Windows.Forms.Label lbl_Settings;
		private System.Windows.Forms.Label lbl_TotFunction;
		private System.Windows.Forms.Label lbl_TotMode;
		private System.Windows.Forms.Panel pnl_Mode;
		private System.Windows.Forms.ComboBox cbx_TargetMode;
		private System.Windows.Forms.Label lbl_TargetMode;
		private System.Windows.Forms.ComboBox cbx_ActualMode;
		private System.Windows.Forms.Label lbl_ActualMode;
		private System.Windows.Forms.Label lbl_Mode;
		private System.Windows.Forms.Label lbl_TotalizerConfiguration;
		private System.Windows.Forms.Button btn_WriteToDevice;
		private System.Windows.Forms.ComboBox cbx_TotMode;
		private System.Windows.Forms.ComboBox cbx_TotFunction;

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		/// <version>1.10.0.0</version>
		private void InitializeComponent()
		{
			this.lbl_Simulation = new System.Windows.Forms.Label();
			this.pnl_Totalizer = new System.Windows.Forms.Panel();
			this.lbl_U1 = new System.Windows.Forms.Label();
			this.cbx_OutStatus = new System.Windows.Forms.ComboBox();
			this.lbl_OutStatus = new System.Windows.Forms.Label();
			this.cbx_OutQuality = new System.Windows.Forms.ComboBox();
			this.lbl_OutQuality = new System.Windows.Forms.Label();
			this.tbx_OutValue = new System.Windows.Forms.TextBox();
			this.lbl_OutValue = new System.Windows.Forms.Label();
			this.lbl_Totalizer = new System.Windows.Forms.Label();
			this.panel3 = new System.Windows.Forms.Panel();
			this.panel5 = new System.Windows.Forms.Panel();
			this.pnl_Limits = new System.Windows.Forms.Panel();
			this.lbl_U4 = new System.Windows.Forms.Label();
			this.lbl_U3 = new System.Windows.Forms.Label();
			this.lbl_Alarms = new System.Windows.Forms.Label();
			this.lbl_Warnings = new System.Windows.Forms.Label();
			this.tbx_LowAlarm = new System.Windows.Forms.TextBox();
			this.tbx_LowWarning = new System.Windows.Forms.TextBox();
			this.lbl_LowLimits = new System.Windows.Forms.Label();
			this.tbx_HighAlarm = new System.Windows.Forms.TextBox();
			this.tbx_HighWarning = new System.Windows.Forms.TextBox();
			this.lbl_HighLimits = new System.Windows.Forms.Label();
			this.lbl_Limits = new System.Windows.Forms.Label();
			this.pnl_FailSafe = new System.Windows.Forms.Panel();
			this.lbl_U2 = new System.Windows.Forms.Label();
			this.cbx_FailSafeMode = new System.Windows.Forms.ComboBox();
			this.lbl_FailSafe = new System.Windows.Forms.Label();
			this.lbl_FailSafeMode = new System.Windows.Forms.Label();
			this.tbx_FailSafeValue = new System.Windows.Forms.TextBox();
			this.lbl_FailSafeValue = new System.Windows.Forms.Label();
			this.panel4 = new System.Windows.Forms.Panel();
			this.pnl_Settings = new System.Windows.Forms.Panel();
			this.cbx_TotMode = new System.Windows.Forms.ComboBox();
			this.cbx_TotFunction = new System.Windows.Forms.ComboBox();
			this.lbl_Settings = new System.Windows.Forms.Label();
			this.lbl_TotFunction = new System.Windows.Forms.Label();
			this.lbl_TotMode = new System.Windows.Forms.Label();
			this.pnl_Mode = new System.Windows.Forms.Panel();
			this.cbx_TargetMode = new System.Windows.Forms.ComboBox();
			this.lbl_TargetMode = new System.Windows.Forms.Label();
			this.cbx_ActualMode = new System.Windows.Forms.ComboBox();
			this.lbl_ActualMode = new System.Windows.Forms.Label();
			this.lbl_Mode = new System.Windows.Forms.Label();
			this.lbl_TotalizerConfiguration = new System.Windows.Forms.Label();
			this.btn_WriteToDevice = new System.Windows.Forms.Button();
			this.pnl_Totalizer.SuspendLayout();
			this.panel3.SuspendLayout();
			this.panel5.SuspendLayout();
			this.pnl_Limits.SuspendLayout();
			this.pnl_FailSafe.SuspendLayout();
			this.panel4.SuspendLayout();
			this.pnl_Settings.SuspendLayout();
			this.pnl_Mode.SuspendLayout();
			this.SuspendLayout();
			// 
			// lbl_Simulation
			// 
			this.lbl_Simulation.Dock = System.Windows.Forms.DockStyle.Top;
			this.lbl_Simulation.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl_Simulation.Location = new System.Drawing.Point(0, 0);
			this.lbl_Simulation.Name = "lbl_Simulation";
			this.lbl_Simulation.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_Simulation.Size = new System.Drawing.Size(700, 30);
			this.lbl_Simulation.TabIndex = 1;
			this.lbl_Simulation.Text = "lbl_Simulation";
			this.lbl_Simulation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// pnl_Totalizer
			// 
			this.pnl_Totalizer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.pnl_Totalizer.Controls.Add(this.lbl_U1);
			this.pnl_Totalizer.Controls.Add(this.cbx_OutStatus);
			this.pnl_Totalizer.Controls.Add(this.lbl_OutStatus);
			this.pnl_Totalizer.Controls.Add(this.cbx_OutQuality);
			this.pnl_Totalizer.Controls.Add(this.lbl_OutQuality);
			this.pnl_Totalizer.Controls.Add(this.tbx_OutValue);
			this.pnl_Totalizer.Controls.Add(this.lbl_OutValue);
			this.pnl_Totalizer.Controls.Add(this.lbl_Totalizer);
			this.pnl_Totalizer.Location = new System.Drawing.Point(10, 45);
			this.pnl_Totalizer.Name = "pnl_Totalizer";
			this.pnl_Totalizer.Size = new System.Drawing.Size(680, 145);
			this.pnl_Totalizer.TabIndex = 3;
			// 
			// lbl_U1
			// 
			this.lbl_U1.Location = new System.Drawing.Point(293, 31);
			this.lbl_U1.Name = "lbl_U1";
			this.lbl_U1.Size = new System.Drawing.Size(40, 23);
			this.lbl_U1.TabIndex = 12;
			this.lbl_U1.Text = "lbl_U1";
			this.lbl_U1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cbx_OutStatus
			// 
			this.cbx_OutStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbx_OutStatus.FormattingEnabled = true;
			this.cbx_OutStatus.Location = new System.Drawing.Point(109, 86);
			this.cbx_OutStatus.Name = "cbx_OutStatus";
			this.cbx_OutStatus.Size = new System.Drawing.Size(180, 21);
			this.cbx_OutStatus.TabIndex = 10;
			// 
			// lbl_OutStatus
			// 
			this.lbl_OutStatus.Location = new System.Drawing.Point(3, 84);
			this.lbl_OutStatus.Name = "lbl_OutStatus";
			this.lbl_OutStatus.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_OutStatus.Size = new System.Drawing.Size(100, 23);
			this.lbl_OutStatus.TabIndex = 9;
			this.lbl_OutStatus.Text = "lbl_OutStatus";
			this.lbl_OutStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cbx_OutQuality
			// 
			this.cbx_OutQuality.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbx_OutQuality.FormattingEnabled = true;
			this.cbx_OutQuality.Location = new System.Drawing.Point(109, 59);
			this.cbx_OutQuality.Name = "cbx_OutQuality";
			this.cbx_OutQuality.Size = new System.Drawing.Size(180, 21);
			this.cbx_OutQuality.TabIndex = 8;
			// 
			// lbl_OutQuality
			// 
			this.lbl_OutQuality.Location = new System.Drawing.Point(3, 57);
			this.lbl_OutQuality.Name = "lbl_OutQuality";
			this.lbl_OutQuality.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_OutQuality.Size = new System.Drawing.Size(100, 23);
			this.lbl_OutQuality.TabIndex = 7;
			this.lbl_OutQuality.Text = "lbl_OutQuality";
			this.lbl_OutQuality.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tbx_OutValue
			// 
			this.tbx_OutValue.Location = new System.Drawing.Point(109, 33);
			this.tbx_OutValue.Name = "tbx_OutValue";
			this.tbx_OutValue.Size = new System.Drawing.Size(180, 20);
			this.tbx_OutValue.TabIndex = 6;
			// 
			// lbl_OutValue
			// 
			this.lbl_OutValue.Location = new System.Drawing.Point(3, 31);
			this.lbl_OutValue.Name = "lbl_OutValue";
			this.lbl_OutValue.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_OutValue.Size = new System.Drawing.Size(100, 23);
			this.lbl_OutValue.TabIndex = 5;
			this.lbl_OutValue.Text = "lbl_OutValue";
			this.lbl_OutValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lbl_Totalizer
			// 
			this.lbl_Totalizer.Dock = System.Windows.Forms.DockStyle.Top;
			this.lbl_Totalizer.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl_Totalizer.Location = new System.Drawing.Point(0, 0);
			this.lbl_Totalizer.Name = "lbl_Totalizer";
			this.lbl_Totalizer.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_Totalizer.Size = new System.Drawing.Size(678, 30);
			this.lbl_Totalizer.TabIndex = 1;
			this.lbl_Totalizer.Text = "lbl_Totalizer";
			this.lbl_Totalizer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// panel3
			// 
			this.panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.panel3.Controls.Add(this.panel5);
			this.panel3.Controls.Add(this.panel4);
			this.panel3.Controls.Add(this.lbl_TotalizerConfiguration);
			this.panel3.Location = new System.Drawing.Point(10, 200);
			this.panel3.Name = "panel3";
			this.panel3.Size = new System.Drawing.Size(680, 225);
			this.panel3.TabIndex = 4;
			// 
			// panel5
			// 
			this.panel5.Controls.Add(this.pnl_Limits);
			this.panel5.Controls.Add(this.pnl_FailSafe);
			this.panel5.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel5.Location = new System.Drawing.Point(345, 30);
			this.panel5.Name = "panel5";
			this.panel5.Size = new System.Drawing.Size(333, 193);
			this.panel5.TabIndex = 3;
			// 
			// pnl_Limits
			// 
			this.pnl_Limits.Controls.Add(this.lbl_U4);
			this.pnl_Limits.Controls.Add(this.lbl_U3);
			this.pnl_Limits.Controls.Add(this.lbl_Alarms);
			this.pnl_Limits.Controls.Add(this.lbl_Warnings);
			this.pnl_Limits.Controls.Add(this.tbx_LowAlarm);
			this.pnl_Limits.Controls.Add(this.tbx_LowWarning);
			this.pnl_Limits.Controls.Add(this.lbl_LowLimits);
			this.pnl_Limits.Controls.Add(this.tbx_HighAlarm);
			this.pnl_Limits.Controls.Add(this.tbx_HighWarning);
			this.pnl_Limits.Controls.Add(this.lbl_HighLimits);
			this.pnl_Limits.Controls.Add(this.lbl_Limits);
			this.pnl_Limits.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnl_Limits.Location = new System.Drawing.Point(0, 90);
			this.pnl_Limits.Name = "pnl_Limits";
			this.pnl_Limits.Size = new System.Drawing.Size(333, 103);
			this.pnl_Limits.TabIndex = 2;
			// 
			// lbl_U4
			// 
			this.lbl_U4.Location = new System.Drawing.Point(293, 72);
			this.lbl_U4.Name = "lbl_U4";
			this.lbl_U4.Size = new System.Drawing.Size(40, 23);
			this.lbl_U4.TabIndex = 21;
			this.lbl_U4.Text = "lbl_U4";
			this.lbl_U4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lbl_U3
			// 
			this.lbl_U3.Location = new System.Drawing.Point(293, 45);
			this.lbl_U3.Name = "lbl_U3";
			this.lbl_U3.Size = new System.Drawing.Size(40, 23);
			this.lbl_U3.TabIndex = 17;
			this.lbl_U3.Text = "lbl_U3";
			this.lbl_U3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lbl_Alarms
			// 
			this.lbl_Alarms.Location = new System.Drawing.Point(204, 25);
			this.lbl_Alarms.Name = "lbl_Alarms";
			this.lbl_Alarms.Size = new System.Drawing.Size(85, 18);
			this.lbl_Alarms.TabIndex = 20;
			this.lbl_Alarms.Text = "lbl_Alarms";
			this.lbl_Alarms.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			// 
			// lbl_Warnings
			// 
			this.lbl_Warnings.Location = new System.Drawing.Point(109, 25);
			this.lbl_Warnings.Name = "lbl_Warnings";
			this.lbl_Warnings.Size = new System.Drawing.Size(85, 18);
			this.lbl_Warnings.TabIndex = 19;
			this.lbl_Warnings.Text = "lbl_Warnings";
			this.lbl_Warnings.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			// 
			// tbx_LowAlarm
			// 
			this.tbx_LowAlarm.Enabled = false;
			this.tbx_LowAlarm.Location = new System.Drawing.Point(204, 74);
			this.tbx_LowAlarm.Name = "tbx_LowAlarm";
			this.tbx_LowAlarm.Size = new System.Drawing.Size(85, 20);
			this.tbx_LowAlarm.TabIndex = 18;
			// 
			// tbx_LowWarning
			// 
			this.tbx_LowWarning.Enabled = false;
			this.tbx_LowWarning.Location = new System.Drawing.Point(109, 74);
			this.tbx_LowWarning.Name = "tbx_LowWarning";
			this.tbx_LowWarning.Size = new System.Drawing.Size(85, 20);
			this.tbx_LowWarning.TabIndex = 17;
			// 
			// lbl_LowLimits
			// 
			this.lbl_LowLimits.Location = new System.Drawing.Point(3, 72);
			this.lbl_LowLimits.Name = "lbl_LowLimits";
			this.lbl_LowLimits.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_LowLimits.Size = new System.Drawing.Size(100, 23);
			this.lbl_LowLimits.TabIndex = 16;
			this.lbl_LowLimits.Text = "lbl_LowLimits";
			this.lbl_LowLimits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tbx_HighAlarm
			// 
			this.tbx_HighAlarm.Enabled = false;
			this.tbx_HighAlarm.Location = new System.Drawing.Point(204, 47);
			this.tbx_HighAlarm.Name = "tbx_HighAlarm";
			this.tbx_HighAlarm.Size = new System.Drawing.Size(85, 20);
			this.tbx_HighAlarm.TabIndex = 15;
			// 
			// tbx_HighWarning
			// 
			this.tbx_HighWarning.Enabled = false;
			this.tbx_HighWarning.Location = new System.Drawing.Point(109, 47);
			this.tbx_HighWarning.Name = "tbx_HighWarning";
			this.tbx_HighWarning.Size = new System.Drawing.Size(85, 20);
			this.tbx_HighWarning.TabIndex = 14;
			// 
			// lbl_HighLimits
			// 
			this.lbl_HighLimits.Location = new System.Drawing.Point(3, 45);
			this.lbl_HighLimits.Name = "lbl_HighLimits";
			this.lbl_HighLimits.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_HighLimits.Size = new System.Drawing.Size(100, 23);
			this.lbl_HighLimits.TabIndex = 13;
			this.lbl_HighLimits.Text = "lbl_HighLimits";
			this.lbl_HighLimits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lbl_Limits
			// 
			this.lbl_Limits.Dock = System.Windows.Forms.DockStyle.Top;
			this.lbl_Limits.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl_Limits.Location = new System.Drawing.Point(0, 0);
			this.lbl_Limits.Name = "lbl_Limits";
			this.lbl_Limits.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_Limits.Size = new System.Drawing.Size(333, 30);
			this.lbl_Limits.TabIndex = 1;
			this.lbl_Limits.Text = "lbl_Limits";
			this.lbl_Limits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// pnl_FailSafe
			// 
			this.pnl_FailSafe.Controls.Add(this.lbl_U2);
			this.pnl_FailSafe.Controls.Add(this.cbx_FailSafeMode);
			this.pnl_FailSafe.Controls.Add(this.lbl_FailSafe);
			this.pnl_FailSafe.Controls.Add(this.lbl_FailSafeMode);
			this.pnl_FailSafe.Controls.Add(this.tbx_FailSafeValue);
			this.pnl_FailSafe.Controls.Add(this.lbl_FailSafeValue);
			this.pnl_FailSafe.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnl_FailSafe.Location = new System.Drawing.Point(0, 0);
			this.pnl_FailSafe.Name = "pnl_FailSafe";
			this.pnl_FailSafe.Size = new System.Drawing.Size(333, 90);
			this.pnl_FailSafe.TabIndex = 1;
			// 
			// lbl_U2
			// 
			this.lbl_U2.Location = new System.Drawing.Point(293, 57);
			this.lbl_U2.Name = "lbl_U2";
			this.lbl_U2.Size = new System.Drawing.Size(40, 23);
			this.lbl_U2.TabIndex = 13;
			this.lbl_U2.Text = "lbl_U2";
			this.lbl_U2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cbx_FailSafeMode
			// 
			this.cbx_FailSafeMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbx_FailSafeMode.Enabled = false;
			this.cbx_FailSafeMode.FormattingEnabled = true;
			this.cbx_FailSafeMode.Location = new System.Drawing.Point(109, 32);
			this.cbx_FailSafeMode.Name = "cbx_FailSafeMode";
			this.cbx_FailSafeMode.Size = new System.Drawing.Size(180, 21);
			this.cbx_FailSafeMode.TabIndex = 12;
			// 
			// lbl_FailSafe
			// 
			this.lbl_FailSafe.Dock = System.Windows.Forms.DockStyle.Top;
			this.lbl_FailSafe.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl_FailSafe.Location = new System.Drawing.Point(0, 0);
			this.lbl_FailSafe.Name = "lbl_FailSafe";
			this.lbl_FailSafe.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_FailSafe.Size = new System.Drawing.Size(333, 30);
			this.lbl_FailSafe.TabIndex = 1;
			this.lbl_FailSafe.Text = "lbl_FailSafe";
			this.lbl_FailSafe.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lbl_FailSafeMode
			// 
			this.lbl_FailSafeMode.Location = new System.Drawing.Point(3, 30);
			this.lbl_FailSafeMode.Name = "lbl_FailSafeMode";
			this.lbl_FailSafeMode.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_FailSafeMode.Size = new System.Drawing.Size(100, 23);
			this.lbl_FailSafeMode.TabIndex = 11;
			this.lbl_FailSafeMode.Text = "lbl_FailSafeMode";
			this.lbl_FailSafeMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// tbx_FailSafeValue
			// 
			this.tbx_FailSafeValue.Enabled = false;
			this.tbx_FailSafeValue.Location = new System.Drawing.Point(109, 59);
			this.tbx_FailSafeValue.Name = "tbx_FailSafeValue";
			this.tbx_FailSafeValue.Size = new System.Drawing.Size(180, 20);
			this.tbx_FailSafeValue.TabIndex = 10;
			// 
			// lbl_FailSafeValue
			// 
			this.lbl_FailSafeValue.Location = new System.Drawing.Point(3, 57);
			this.lbl_FailSafeValue.Name = "lbl_FailSafeValue";
			this.lbl_FailSafeValue.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_FailSafeValue.Size = new System.Drawing.Size(100, 23);
			this.lbl_FailSafeValue.TabIndex = 9;
			this.lbl_FailSafeValue.Text = "lbl_FailSafeValue";
			this.lbl_FailSafeValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// panel4
			// 
			this.panel4.Controls.Add(this.pnl_Settings);
			this.panel4.Controls.Add(this.pnl_Mode);
			this.panel4.Dock = System.Windows.Forms.DockStyle.Left;
			this.panel4.Location = new System.Drawing.Point(0, 30);
			this.panel4.Name = "panel4";
			this.panel4.Size = new System.Drawing.Size(345, 193);
			this.panel4.TabIndex = 2;
			// 
			// pnl_Settings
			// 
			this.pnl_Settings.Controls.Add(this.cbx_TotMode);
			this.pnl_Settings.Controls.Add(this.cbx_TotFunction);
			this.pnl_Settings.Controls.Add(this.lbl_Settings);
			this.pnl_Settings.Controls.Add(this.lbl_TotFunction);
			this.pnl_Settings.Controls.Add(this.lbl_TotMode);
			this.pnl_Settings.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnl_Settings.Location = new System.Drawing.Point(0, 90);
			this.pnl_Settings.Name = "pnl_Settings";
			this.pnl_Settings.Size = new System.Drawing.Size(345, 103);
			this.pnl_Settings.TabIndex = 1;
			// 
			// cbx_TotMode
			// 
			this.cbx_TotMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbx_TotMode.Enabled = false;
			this.cbx_TotMode.FormattingEnabled = true;
			this.cbx_TotMode.Location = new System.Drawing.Point(109, 73);
			this.cbx_TotMode.Name = "cbx_TotMode";
			this.cbx_TotMode.Size = new System.Drawing.Size(180, 21);
			this.cbx_TotMode.TabIndex = 14;
			// 
			// cbx_TotFunction
			// 
			this.cbx_TotFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbx_TotFunction.Enabled = false;
			this.cbx_TotFunction.FormattingEnabled = true;
			this.cbx_TotFunction.Location = new System.Drawing.Point(109, 46);
			this.cbx_TotFunction.Name = "cbx_TotFunction";
			this.cbx_TotFunction.Size = new System.Drawing.Size(180, 21);
			this.cbx_TotFunction.TabIndex = 13;
			// 
			// lbl_Settings
			// 
			this.lbl_Settings.Dock = System.Windows.Forms.DockStyle.Top;
			this.lbl_Settings.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl_Settings.Location = new System.Drawing.Point(0, 0);
			this.lbl_Settings.Name = "lbl_Settings";
			this.lbl_Settings.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_Settings.Size = new System.Drawing.Size(345, 30);
			this.lbl_Settings.TabIndex = 1;
			this.lbl_Settings.Text = "lbl_Settings";
			this.lbl_Settings.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lbl_TotFunction
			// 
			this.lbl_TotFunction.Location = new System.Drawing.Point(3, 45);
			this.lbl_TotFunction.Name = "lbl_TotFunction";
			this.lbl_TotFunction.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_TotFunction.Size = new System.Drawing.Size(100, 23);
			this.lbl_TotFunction.TabIndex = 7;
			this.lbl_TotFunction.Text = "lbl_TotFunction";
			this.lbl_TotFunction.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lbl_TotMode
			// 
			this.lbl_TotMode.Location = new System.Drawing.Point(3, 72);
			this.lbl_TotMode.Name = "lbl_TotMode";
			this.lbl_TotMode.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_TotMode.Size = new System.Drawing.Size(100, 23);
			this.lbl_TotMode.TabIndex = 10;
			this.lbl_TotMode.Text = "lbl_TotMode";
			this.lbl_TotMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// pnl_Mode
			// 
			this.pnl_Mode.Controls.Add(this.cbx_TargetMode);
			this.pnl_Mode.Controls.Add(this.lbl_TargetMode);
			this.pnl_Mode.Controls.Add(this.cbx_ActualMode);
			this.pnl_Mode.Controls.Add(this.lbl_ActualMode);
			this.pnl_Mode.Controls.Add(this.lbl_Mode);
			this.pnl_Mode.Dock = System.Windows.Forms.DockStyle.Top;
			this.pnl_Mode.Location = new System.Drawing.Point(0, 0);
			this.pnl_Mode.Name = "pnl_Mode";
			this.pnl_Mode.Size = new System.Drawing.Size(345, 90);
			this.pnl_Mode.TabIndex = 0;
			// 
			// cbx_TargetMode
			// 
			this.cbx_TargetMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbx_TargetMode.FormattingEnabled = true;
			this.cbx_TargetMode.Location = new System.Drawing.Point(109, 59);
			this.cbx_TargetMode.Name = "cbx_TargetMode";
			this.cbx_TargetMode.Size = new System.Drawing.Size(180, 21);
			this.cbx_TargetMode.TabIndex = 14;
			this.cbx_TargetMode.SelectedIndexChanged += new System.EventHandler(this.cbx_TargetMode_SelectedIndexChanged);
			// 
			// lbl_TargetMode
			// 
			this.lbl_TargetMode.Location = new System.Drawing.Point(3, 57);
			this.lbl_TargetMode.Name = "lbl_TargetMode";
			this.lbl_TargetMode.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_TargetMode.Size = new System.Drawing.Size(100, 23);
			this.lbl_TargetMode.TabIndex = 13;
			this.lbl_TargetMode.Text = "lbl_TargetMode";
			this.lbl_TargetMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cbx_ActualMode
			// 
			this.cbx_ActualMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbx_ActualMode.Enabled = false;
			this.cbx_ActualMode.FormattingEnabled = true;
			this.cbx_ActualMode.Location = new System.Drawing.Point(109, 32);
			this.cbx_ActualMode.Name = "cbx_ActualMode";
			this.cbx_ActualMode.Size = new System.Drawing.Size(180, 21);
			this.cbx_ActualMode.TabIndex = 12;
			// 
			// lbl_ActualMode
			// 
			this.lbl_ActualMode.Location = new System.Drawing.Point(3, 30);
			this.lbl_ActualMode.Name = "lbl_ActualMode";
			this.lbl_ActualMode.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_ActualMode.Size = new System.Drawing.Size(100, 23);
			this.lbl_ActualMode.TabIndex = 11;
			this.lbl_ActualMode.Text = "lbl_ActualMode";
			this.lbl_ActualMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lbl_Mode
			// 
			this.lbl_Mode.Dock = System.Windows.Forms.DockStyle.Top;
			this.lbl_Mode.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl_Mode.Location = new System.Drawing.Point(0, 0);
			this.lbl_Mode.Name = "lbl_Mode";
			this.lbl_Mode.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_Mode.Size = new System.Drawing.Size(345, 30);
			this.lbl_Mode.TabIndex = 1;
			this.lbl_Mode.Text = "lbl_Mode";
			this.lbl_Mode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lbl_TotalizerConfiguration
			// 
			this.lbl_TotalizerConfiguration.Dock = System.Windows.Forms.DockStyle.Top;
			this.lbl_TotalizerConfiguration.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl_TotalizerConfiguration.Location = new System.Drawing.Point(0, 0);
			this.lbl_TotalizerConfiguration.Name = "lbl_TotalizerConfiguration";
			this.lbl_TotalizerConfiguration.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.lbl_TotalizerConfiguration.Size = new System.Drawing.Size(678, 30);
			this.lbl_TotalizerConfiguration.TabIndex = 1;
			this.lbl_TotalizerConfiguration.Text = "lbl_TotalizerConfiguration";
			this.lbl_TotalizerConfiguration.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btn_WriteToDevice
			// 
			this.btn_WriteToDevice.Location = new System.Drawing.Point(9, 431);
			this.btn_WriteToDevice.Name = "btn_WriteToDevice";
			this.btn_WriteToDevice.Size = new System.Drawing.Size(682, 23);
			this.btn_WriteToDevice.TabIndex = 5;
			this.btn_WriteToDevice.Text = "btn_WriteToDevice";
			this.btn_WriteToDevice.UseVisualStyleBackColor = true;
			this.btn_WriteToDevice.Click += new System.EventHandler(this.btn_WriteToDevice_Click);
			// 
			// ProfibusTOTUI
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.AutoScroll = true;
			this.AutoScrollMinSize = new System.Drawing.Size(700, 460);
			this.Controls.Add(this.btn_WriteToDevice);
			this.Controls.Add(this.panel3);
			this.Controls.Add(this.pnl_Totalizer);
			this.Controls.Add(this.lbl_Simulation);
			this.Name = "ProfibusTOTUI";
			this.Size = new System.Drawing.Size(700, 460);
			this.pnl_Totalizer.ResumeLayout(false);
			this.pnl_Totalizer.PerformLayout();
			this.panel3.ResumeLayout(false);
			this.panel5.ResumeLayout(false);
			this.pnl_Limits.ResumeLayout(false);
			this.pnl_Limits.PerformLayout();
			this.pnl_FailSafe.ResumeLayout(false);
			this.pnl_FailSafe.PerformLayout();
			this.panel4.ResumeLayout(false);
			this.pnl_Settings.ResumeLayout(false);
			this.pnl_Mode.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
