namespace Simulation.UI.WinForms.Controls.Profibus
{
    partial class ProfibusAIUI
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            this.lbl_Simulation = new System.Windows.Forms.Label();
            this.pnl_SimulationData = new System.Windows.Forms.Panel();
            this.lbl_U1 = new System.Windows.Forms.Label();
            this.cbx_SimEnabled = new System.Windows.Forms.ComboBox();
            this.lbl_SimEnabled = new System.Windows.Forms.Label();
            this.cbx_SimStatus = new System.Windows.Forms.ComboBox();
            this.lbl_SimStatus = new System.Windows.Forms.Label();
            this.cbx_SimQuality = new System.Windows.Forms.ComboBox();
            this.lbl_SimQuality = new System.Windows.Forms.Label();
            this.tbx_SimValue = new System.Windows.Forms.TextBox();
            this.lbl_SimValue = new System.Windows.Forms.Label();
            this.lbl_SimulationData = new System.Windows.Forms.Label();
            this.pnl_AnalogInputOut = new System.Windows.Forms.Panel();
            this.lbl_U2 = new System.Windows.Forms.Label();
            this.cbx_OutStatus = new System.Windows.Forms.ComboBox();
            this.lbl_OutStatus = new System.Windows.Forms.Label();
            this.cbx_OutQuality = new System.Windows.Forms.ComboBox();
            this.lbl_OutQuality = new System.Windows.Forms.Label();
            this.tbx_OutValue = new System.Windows.Forms.TextBox();
            this.lbl_OutValue = new System.Windows.Forms.Label();
            this.lbl_AnalogInputOut = new System.Windows.Forms.Label();
            this.panel3 = new System.Windows.Forms.Panel();
            this.panel5 = new System.Windows.Forms.Panel();
            this.pnl_Limits = new System.Windows.Forms.Panel();
            this.lbl_U7 = new System.Windows.Forms.Label();
            this.lbl_U6 = new System.Windows.Forms.Label();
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
            this.lbl_U3 = new System.Windows.Forms.Label();
            this.cbx_FailSafeMode = new System.Windows.Forms.ComboBox();
            this.lbl_FailSafe = new System.Windows.Forms.Label();
            this.lbl_FailSafeMode = new System.Windows.Forms.Label();
            this.tbx_FailSafeValue = new System.Windows.Forms.TextBox();
            this.lbl_FailSafeValue = new System.Windows.Forms.Label();
            this.panel4 = new System.Windows.Forms.Panel();
            this.pnl_Scaling = new System.Windows.Forms.Panel();
            this.lbl_U5 = new System.Windows.Forms.Label();
            this.lbl_U4 = new System.Windows.Forms.Label();
            this.lbl_Scale100 = new System.Windows.Forms.Label();
            this.lbl_Scale0 = new System.Windows.Forms.Label();
            this.tbx_OutScale100 = new System.Windows.Forms.TextBox();
            this.lbl_Scaling = new System.Windows.Forms.Label();
            this.tbx_OutScale0 = new System.Windows.Forms.TextBox();
            this.tbx_PVScale0 = new System.Windows.Forms.TextBox();
            this.lbl_PVScale = new System.Windows.Forms.Label();
            this.lbl_OutScale = new System.Windows.Forms.Label();
            this.tbx_PVScale100 = new System.Windows.Forms.TextBox();
            this.pnl_Mode = new System.Windows.Forms.Panel();
            this.cbx_TargetMode = new System.Windows.Forms.ComboBox();
            this.lbl_TargetMode = new System.Windows.Forms.Label();
            this.cbx_ActualMode = new System.Windows.Forms.ComboBox();
            this.lbl_ActualMode = new System.Windows.Forms.Label();
            this.lbl_Mode = new System.Windows.Forms.Label();
            this.lbl_AnalogInputConfiguration = new System.Windows.Forms.Label();
            this.btn_WriteToDevice = new System.Windows.Forms.Button();
            this.pnl_SimulationData.SuspendLayout();
            this.pnl_AnalogInputOut.SuspendLayout();
            this.panel3.SuspendLayout();
            this.panel5.SuspendLayout();
            this.pnl_Limits.SuspendLayout();
            this.pnl_FailSafe.SuspendLayout();
            this.panel4.SuspendLayout();
            this.pnl_Scaling.SuspendLayout();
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
            this.lbl_Simulation.TabIndex = 0;
            this.lbl_Simulation.Text = "lbl_Simulation";
            this.lbl_Simulation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnl_SimulationData
            // 
            this.pnl_SimulationData.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pnl_SimulationData.Controls.Add(this.lbl_U1);
            this.pnl_SimulationData.Controls.Add(this.cbx_SimEnabled);
            this.pnl_SimulationData.Controls.Add(this.lbl_SimEnabled);
            this.pnl_SimulationData.Controls.Add(this.cbx_SimStatus);
            this.pnl_SimulationData.Controls.Add(this.lbl_SimStatus);
            this.pnl_SimulationData.Controls.Add(this.cbx_SimQuality);
            this.pnl_SimulationData.Controls.Add(this.lbl_SimQuality);
            this.pnl_SimulationData.Controls.Add(this.tbx_SimValue);
            this.pnl_SimulationData.Controls.Add(this.lbl_SimValue);
            this.pnl_SimulationData.Controls.Add(this.lbl_SimulationData);
            this.pnl_SimulationData.Location = new System.Drawing.Point(10, 45);
            this.pnl_SimulationData.Name = "pnl_SimulationData";
            this.pnl_SimulationData.Size = new System.Drawing.Size(335, 145);
            this.pnl_SimulationData.TabIndex = 1;
            // 
            // lbl_U1
            // 
            this.lbl_U1.Location = new System.Drawing.Point(293, 31);
            this.lbl_U1.Name = "lbl_U1";
            this.lbl_U1.Size = new System.Drawing.Size(40, 23);
            this.lbl_U1.TabIndex = 11;
            this.lbl_U1.Text = "lbl_U1";
            this.lbl_U1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbx_SimEnabled
            // 
            this.cbx_SimEnabled.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbx_SimEnabled.FormattingEnabled = true;
            this.cbx_SimEnabled.Location = new System.Drawing.Point(109, 113);
            this.cbx_SimEnabled.Name = "cbx_SimEnabled";
            this.cbx_SimEnabled.Size = new System.Drawing.Size(180, 21);
            this.cbx_SimEnabled.TabIndex = 10;
            // 
            // lbl_SimEnabled
            // 
            this.lbl_SimEnabled.Location = new System.Drawing.Point(3, 111);
            this.lbl_SimEnabled.Name = "lbl_SimEnabled";
            this.lbl_SimEnabled.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
            this.lbl_SimEnabled.Size = new System.Drawing.Size(100, 23);
            this.lbl_SimEnabled.TabIndex = 9;
            this.lbl_SimEnabled.Text = "lbl_SimEnabled";
            this.lbl_SimEnabled.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbx_SimStatus
            // 
            this.cbx_SimStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbx_SimStatus.FormattingEnabled = true;
            this.cbx_SimStatus.Location = new System.Drawing.Point(109, 86);
            this.cbx_SimStatus.Name = "cbx_SimStatus";
            this.cbx_SimStatus.Size = new System.Drawing.Size(180, 21);
            this.cbx_SimStatus.TabIndex = 8;
            // 
            // lbl_SimStatus
            // 
            this.lbl_SimStatus.Location = new System.Drawing.Point(3, 84);
            this.lbl_SimStatus.Name = "lbl_SimStatus";
            this.lbl_SimStatus.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
            this.lbl_SimStatus.Size = new System.Drawing.Size(100, 23);
            this.lbl_SimStatus.TabIndex = 7;
            this.lbl_SimStatus.Text = "lbl_SimStatus";
            this.lbl_SimStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbx_SimQuality
            // 
            this.cbx_SimQuality.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbx_SimQuality.FormattingEnabled = true;
            this.cbx_SimQuality.Location = new System.Drawing.Point(109, 59);
            this.cbx_SimQuality.Name = "cbx_SimQuality";
            this.cbx_SimQuality.Size = new System.Drawing.Size(180, 21);
            this.cbx_SimQuality.TabIndex = 6;
            // 
            // lbl_SimQuality
            // 
            this.lbl_SimQuality.Location = new System.Drawing.Point(3, 57);
            this.lbl_SimQuality.Name = "lbl_SimQuality";
            this.lbl_SimQuality.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
            this.lbl_SimQuality.Size = new System.Drawing.Size(100, 23);
            this.lbl_SimQuality.TabIndex = 5;
            this.lbl_SimQuality.Text = "lbl_SimQuality";
            this.lbl_SimQuality.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tbx_SimValue
            // 
            this.tbx_SimValue.Location = new System.Drawing.Point(109, 33);
            this.tbx_SimValue.Name = "tbx_SimValue";
            this.tbx_SimValue.Size = new System.Drawing.Size(180, 20);
            this.tbx_SimValue.TabIndex = 4;
            // 
            // lbl_SimValue
            // 
            this.lbl_SimValue.Location = new System.Drawing.Point(3, 31);
            this.lbl_SimValue.Name = "lbl_SimValue";
            this.lbl_SimValue.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
            this.lbl_SimValue.Size = new System.Drawing.Size(100, 23);
            this.lbl_SimValue.TabIndex = 3;
            this.lbl_SimValue.Text = "lbl_SimValue";
            this.lbl_SimValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lbl_SimulationData
            // 
            this.lbl_SimulationData.Dock = System.Windows.Forms.DockStyle.Top;
            this.lbl_SimulationData.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbl_SimulationData.Location = new System.Drawing.Point(0, 0);
            this.lbl_SimulationData.Name = "lbl_SimulationData";
            this.lbl_SimulationData.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
            this.lbl_SimulationData.Size = new System.Drawing.Size(333, 30);
            this.lbl_SimulationData.TabIndex = 0;
            this.lbl_SimulationData.Text = "lbl_SimulationData";
            this.lbl_SimulationData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnl_AnalogInputOut
            // 
            this.pnl_AnalogInputOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pnl_AnalogInputOut.Controls.Add(this.lbl_U2);
            this.pnl_AnalogInputOut.Controls.Add(this.cbx_OutStatus);
            this.pnl_AnalogInputOut.Controls.Add(this.lbl_OutStatus);
            this.pnl_AnalogInputOut.Controls.Add(this.cbx_OutQuality);
            this.pnl_AnalogInputOut.Controls.Add(this.lbl_OutQuality);
            this.pnl_AnalogInputOut.Controls.Add(this.tbx_OutValue);
            this.pnl_AnalogInputOut.Controls.Add(this.lbl_OutValue);
            this.pnl_AnalogInputOut.Controls.Add(this.lbl_AnalogInputOut);
            this.pnl_AnalogInputOut.Location = new System.Drawing.Point(355, 45);
            this.pnl_AnalogInputOut.Name = "pnl_AnalogInputOut";
            this.pnl_AnalogInputOut.Size = new System.Drawing.Size(335, 145);
            this.pnl_AnalogInputOut.TabIndex = 2;
            // 
            // lbl_U2
            // 
            this.lbl_U2.Location = new System.Drawing.Point(293, 31);
            this.lbl_U2.Name = "lbl_U2";
            this.lbl_U2.Size = new System.Drawing.Size(40, 23);
            this.lbl_U2.TabIndex = 12;
            this.lbl_U2.Text = "lbl_U2";
            this.lbl_U2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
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
            // lbl_AnalogInputOut
            // 
            this.lbl_AnalogInputOut.Dock = System.Windows.Forms.DockStyle.Top;
            this.lbl_AnalogInputOut.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbl_AnalogInputOut.Location = new System.Drawing.Point(0, 0);
            this.lbl_AnalogInputOut.Name = "lbl_AnalogInputOut";
            this.lbl_AnalogInputOut.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
            this.lbl_AnalogInputOut.Size = new System.Drawing.Size(333, 30);
            this.lbl_AnalogInputOut.TabIndex = 1;
            this.lbl_AnalogInputOut.Text = "lbl_AnalogInputOut";
            this.lbl_AnalogInputOut.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // panel3
            // 
            this.panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel3.Controls.Add(this.panel5);
            this.panel3.Controls.Add(this.panel4);
            this.panel3.Controls.Add(this.lbl_AnalogInputConfiguration);
            this.panel3.Location = new System.Drawing.Point(10, 200);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(680, 225);
            this.panel3.TabIndex = 3;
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
            this.pnl_Limits.Controls.Add(this.lbl_U7);
            this.pnl_Limits.Controls.Add(this.lbl_U6);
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
            // lbl_U7
            // 
            this.lbl_U7.Location = new System.Drawing.Point(293, 72);
            this.lbl_U7.Name = "lbl_U7";
            this.lbl_U7.Size = new System.Drawing.Size(40, 23);
            this.lbl_U7.TabIndex = 21;
            this.lbl_U7.Text = "lbl_U7";
            this.lbl_U7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lbl_U6
            // 
            this.lbl_U6.Location = new System.Drawing.Point(293, 45);
            this.lbl_U6.Name = "lbl_U6";
            this.lbl_U6.Size = new System.Drawing.Size(40, 23);
            this.lbl_U6.TabIndex = 17;
            this.lbl_U6.Text = "lbl_U6";
            this.lbl_U6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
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
            this.pnl_FailSafe.Controls.Add(this.lbl_U3);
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
            // lbl_U3
            // 
            this.lbl_U3.Location = new System.Drawing.Point(293, 57);
            this.lbl_U3.Name = "lbl_U3";
            this.lbl_U3.Size = new System.Drawing.Size(40, 23);
            this.lbl_U3.TabIndex = 13;
            this.lbl_U3.Text = "lbl_U3";
            this.lbl_U3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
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
            this.panel4.Controls.Add(this.pnl_Scaling);
            this.panel4.Controls.Add(this.pnl_Mode);
            this.panel4.Dock = System.Windows.Forms.DockStyle.Left;
            this.panel4.Location = new System.Drawing.Point(0, 30);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(345, 193);
            this.panel4.TabIndex = 2;
            // 
            // pnl_Scaling
            // 
            this.pnl_Scaling.Controls.Add(this.lbl_U5);
            this.pnl_Scaling.Controls.Add(this.lbl_U4);
            this.pnl_Scaling.Controls.Add(this.lbl_Scale100);
            this.pnl_Scaling.Controls.Add(this.lbl_Scale0);
            this.pnl_Scaling.Controls.Add(this.tbx_OutScale100);
            this.pnl_Scaling.Controls.Add(this.lbl_Scaling);
            this.pnl_Scaling.Controls.Add(this.tbx_OutScale0);
            this.pnl_Scaling.Controls.Add(this.tbx_PVScale0);
            this.pnl_Scaling.Controls.Add(this.lbl_PVScale);
            this.pnl_Scaling.Controls.Add(this.lbl_OutScale);
            this.pnl_Scaling.Controls.Add(this.tbx_PVScale100);
            this.pnl_Scaling.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnl_Scaling.Location = new System.Drawing.Point(0, 90);
            this.pnl_Scaling.Name = "pnl_Scaling";
            this.pnl_Scaling.Size = new System.Drawing.Size(345, 103);
            this.pnl_Scaling.TabIndex = 1;
            // 
            // lbl_U5
            // 
            this.lbl_U5.Location = new System.Drawing.Point(293, 72);
            this.lbl_U5.Name = "lbl_U5";
            this.lbl_U5.Size = new System.Drawing.Size(40, 23);
            this.lbl_U5.TabIndex = 16;
            this.lbl_U5.Text = "lbl_U5";
            this.lbl_U5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lbl_U4
            // 
            this.lbl_U4.Location = new System.Drawing.Point(293, 45);
            this.lbl_U4.Name = "lbl_U4";
            this.lbl_U4.Size = new System.Drawing.Size(40, 23);
            this.lbl_U4.TabIndex = 15;
            this.lbl_U4.Text = "lbl_U4";
            this.lbl_U4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lbl_Scale100
            // 
            this.lbl_Scale100.Location = new System.Drawing.Point(204, 25);
            this.lbl_Scale100.Name = "lbl_Scale100";
            this.lbl_Scale100.Size = new System.Drawing.Size(85, 18);
            this.lbl_Scale100.TabIndex = 14;
            this.lbl_Scale100.Text = "lbl_Scale100";
            this.lbl_Scale100.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
            // 
            // lbl_Scale0
            // 
            this.lbl_Scale0.Location = new System.Drawing.Point(109, 25);
            this.lbl_Scale0.Name = "lbl_Scale0";
            this.lbl_Scale0.Size = new System.Drawing.Size(85, 18);
            this.lbl_Scale0.TabIndex = 13;
            this.lbl_Scale0.Text = "lbl_Scale0";
            this.lbl_Scale0.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
            // 
            // tbx_OutScale100
            // 
            this.tbx_OutScale100.Enabled = false;
            this.tbx_OutScale100.Location = new System.Drawing.Point(204, 74);
            this.tbx_OutScale100.Name = "tbx_OutScale100";
            this.tbx_OutScale100.Size = new System.Drawing.Size(85, 20);
            this.tbx_OutScale100.TabIndex = 12;
            // 
            // lbl_Scaling
            // 
            this.lbl_Scaling.Dock = System.Windows.Forms.DockStyle.Top;
            this.lbl_Scaling.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbl_Scaling.Location = new System.Drawing.Point(0, 0);
            this.lbl_Scaling.Name = "lbl_Scaling";
            this.lbl_Scaling.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
            this.lbl_Scaling.Size = new System.Drawing.Size(345, 30);
            this.lbl_Scaling.TabIndex = 1;
            this.lbl_Scaling.Text = "lbl_Scaling";
            this.lbl_Scaling.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tbx_OutScale0
            // 
            this.tbx_OutScale0.Enabled = false;
            this.tbx_OutScale0.Location = new System.Drawing.Point(109, 74);
            this.tbx_OutScale0.Name = "tbx_OutScale0";
            this.tbx_OutScale0.Size = new System.Drawing.Size(85, 20);
            this.tbx_OutScale0.TabIndex = 11;
            // 
            // tbx_PVScale0
            // 
            this.tbx_PVScale0.Enabled = false;
            this.tbx_PVScale0.Location = new System.Drawing.Point(109, 47);
            this.tbx_PVScale0.Name = "tbx_PVScale0";
            this.tbx_PVScale0.Size = new System.Drawing.Size(85, 20);
            this.tbx_PVScale0.TabIndex = 8;
            // 
            // lbl_PVScale
            // 
            this.lbl_PVScale.Location = new System.Drawing.Point(3, 45);
            this.lbl_PVScale.Name = "lbl_PVScale";
            this.lbl_PVScale.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
            this.lbl_PVScale.Size = new System.Drawing.Size(100, 23);
            this.lbl_PVScale.TabIndex = 7;
            this.lbl_PVScale.Text = "lbl_PVScale";
            this.lbl_PVScale.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lbl_OutScale
            // 
            this.lbl_OutScale.Location = new System.Drawing.Point(3, 72);
            this.lbl_OutScale.Name = "lbl_OutScale";
            this.lbl_OutScale.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
            this.lbl_OutScale.Size = new System.Drawing.Size(100, 23);
            this.lbl_OutScale.TabIndex = 10;
            this.lbl_OutScale.Text = "lbl_OutScale";
            this.lbl_OutScale.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tbx_PVScale100
            // 
            this.tbx_PVScale100.Enabled = false;
            this.tbx_PVScale100.Location = new System.Drawing.Point(204, 47);
            this.tbx_PVScale100.Name = "tbx_PVScale100";
            this.tbx_PVScale100.Size = new System.Drawing.Size(85, 20);
            this.tbx_PVScale100.TabIndex = 9;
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
            // lbl_AnalogInputConfiguration
            // 
            this.lbl_AnalogInputConfiguration.Dock = System.Windows.Forms.DockStyle.Top;
            this.lbl_AnalogInputConfiguration.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbl_AnalogInputConfiguration.Location = new System.Drawing.Point(0, 0);
            this.lbl_AnalogInputConfiguration.Name = "lbl_AnalogInputConfiguration";
            this.lbl_AnalogInputConfiguration.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
            this.lbl_AnalogInputConfiguration.Size = new System.Drawing.Size(678, 30);
            this.lbl_AnalogInputConfiguration.TabIndex = 1;
            this.lbl_AnalogInputConfiguration.Text = "lbl_AnalogInputConfiguration";
            this.lbl_AnalogInputConfiguration.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btn_WriteToDevice
            // 
            this.btn_WriteToDevice.Location = new System.Drawing.Point(9, 431);
            this.btn_WriteToDevice.Name = "btn_WriteToDevice";
            this.btn_WriteToDevice.Size = new System.Drawing.Size(682, 23);
            this.btn_WriteToDevice.TabIndex = 4;
            this.btn_WriteToDevice.Text = "btn_WriteToDevice";
            this.btn_WriteToDevice.UseVisualStyleBackColor = true;
            this.btn_WriteToDevice.Click += new System.EventHandler(this.btn_WriteToDevice_Click);
            // 
            // ProfibusAIUI
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(700, 460);
            this.Controls.Add(this.btn_WriteToDevice);
            this.Controls.Add(this.panel3);
            this.Controls.Add(this.pnl_AnalogInputOut);
            this.Controls.Add(this.pnl_SimulationData);
            this.Controls.Add(this.lbl_Simulation);
            this.Name = "ProfibusAIUI";
            this.Size = new System.Drawing.Size(700, 460);
            this.pnl_SimulationData.ResumeLayout(false);
            this.pnl_SimulationData.PerformLayout();
            this.pnl_AnalogInputOut.ResumeLayout(false);
            this.pnl_AnalogInputOut.PerformLayout();
            this.panel3.ResumeLayout(false);
            this.panel5.ResumeLayout(false);
            this.pnl_Limits.ResumeLayout(false);
            this.pnl_Limits.PerformLayout();
            this.pnl_FailSafe.ResumeLayout(false);
            this.pnl_FailSafe.PerformLayout();
            this.panel4.ResumeLayout(false);
            this.pnl_Scaling.ResumeLayout(false);
            this.pnl_Scaling.PerformLayout();
            this.pnl_Mode.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Label lbl_Simulation;
        private System.Windows.Forms.Panel pnl_SimulationData;
        private System.Windows.Forms.Label lbl_SimulationData;
        private System.Windows.Forms.Panel pnl_AnalogInputOut;
        private System.Windows.Forms.Label lbl_AnalogInputOut;
        private System.Windows.Forms.ComboBox cbx_SimEnabled;
        private System.Windows.Forms.Label lbl_SimEnabled;
        private System.Windows.Forms.ComboBox cbx_SimStatus;
        private System.Windows.Forms.Label lbl_SimStatus;
        private System.Windows.Forms.ComboBox cbx_SimQuality;
        private System.Windows.Forms.Label lbl_SimQuality;
        private System.Windows.Forms.TextBox tbx_SimValue;
        private System.Windows.Forms.Label lbl_SimValue;
        private System.Windows.Forms.ComboBox cbx_OutStatus;
        private System.Windows.Forms.Label lbl_OutStatus;
        private System.Windows.Forms.ComboBox cbx_OutQuality;
        private System.Windows.Forms.Label lbl_OutQuality;
        private System.Windows.Forms.TextBox tbx_OutValue;
        private System.Windows.Forms.Label lbl_OutValue;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Panel panel5;
        private System.Windows.Forms.Panel pnl_Limits;
        private System.Windows.Forms.TextBox tbx_LowAlarm;
        private System.Windows.Forms.TextBox tbx_LowWarning;
        private System.Windows.Forms.Label lbl_LowLimits;
        private System.Windows.Forms.TextBox tbx_HighAlarm;
        private System.Windows.Forms.TextBox tbx_HighWarning;
        private System.Windows.Forms.Label lbl_HighLimits;
        private System.Windows.Forms.Label lbl_Limits;
        private System.Windows.Forms.Panel pnl_FailSafe;
        private System.Windows.Forms.TextBox tbx_OutScale100;
        private System.Windows.Forms.TextBox tbx_OutScale0;
        private System.Windows.Forms.Label lbl_OutScale;
        private System.Windows.Forms.TextBox tbx_PVScale100;
        private System.Windows.Forms.TextBox tbx_PVScale0;
        private System.Windows.Forms.Label lbl_PVScale;
        private System.Windows.Forms.Label lbl_FailSafe;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Panel pnl_Scaling;
        private System.Windows.Forms.ComboBox cbx_FailSafeMode;
        private System.Windows.Forms.Label lbl_FailSafeMode;
        private System.Windows.Forms.TextBox tbx_FailSafeValue;
        private System.Windows.Forms.Label lbl_FailSafeValue;
        private System.Windows.Forms.Label lbl_Scaling;
        private System.Windows.Forms.Panel pnl_Mode;
        private System.Windows.Forms.ComboBox cbx_TargetMode;
        private System.Windows.Forms.Label lbl_TargetMode;
        private System.Windows.Forms.ComboBox cbx_ActualMode;
        private System.Windows.Forms.Label lbl_ActualMode;
        private System.Windows.Forms.Label lbl_Mode;
        private System.Windows.Forms.Label lbl_AnalogInputConfiguration;
        private System.Windows.Forms.Button btn_WriteToDevice;
        private System.Windows.Forms.Label lbl_Alarms;
        private System.Windows.Forms.Label lbl_Warnings;
        private System.Windows.Forms.Label lbl_Scale100;
        private System.Windows.Forms.Label lbl_Scale0;
        private System.Windows.Forms.Label lbl_U1;
        private System.Windows.Forms.Label lbl_U2;
        private System.Windows.Forms.Label lbl_U7;
        private System.Windows.Forms.Label lbl_U6;
        private System.Windows.Forms.Label lbl_U3;
        private System.Windows.Forms.Label lbl_U5;
        private System.Windows.Forms.Label lbl_U4;
    }
}
