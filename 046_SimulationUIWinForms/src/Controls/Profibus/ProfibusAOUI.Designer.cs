namespace Simulation.UI.WinForms.Controls.Profibus
{
    partial class ProfibusAOUI
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.Panel pnl_FailSafe;
        private System.Windows.Forms.Label lbl_U2;
        private System.Windows.Forms.ComboBox cbx_FailSafeMode;
        private System.Windows.Forms.Label lbl_FailSafe;
        private System.Windows.Forms.Label lbl_FailSafeMode;
        private System.Windows.Forms.TextBox tbx_FailSafeValue;
        private System.Windows.Forms.Label lbl_FailSafeValue;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Panel pnl_Scaling;
        private System.Windows.Forms.Label lbl_U4;
        private System.Windows.Forms.Label lbl_U3;
        private System.Windows.Forms.Label lbl_Scale100;
        private System.Windows.Forms.Label lbl_Scale0;
        private System.Windows.Forms.TextBox tbx_OutScale100;
        private System.Windows.Forms.Label lbl_Scaling;
        private System.Windows.Forms.TextBox tbx_OutScale0;
        private System.Windows.Forms.TextBox tbx_PVScale0;
        private System.Windows.Forms.Label lbl_PVScale;
        private System.Windows.Forms.Label lbl_OutScale;
        private System.Windows.Forms.TextBox tbx_PVScale100;
        private System.Windows.Forms.Panel pnl_Mode;
        private System.Windows.Forms.ComboBox cbx_TargetMode;
        private System.Windows.Forms.Label lbl_TargetMode;
        private System.Windows.Forms.ComboBox cbx_ActualMode;
        private System.Windows.Forms.Label lbl_ActualMode;
        private System.Windows.Forms.Label lbl_Mode;
        private System.Windows.Forms.Button btn_WriteToDevice;
        private System.Windows.Forms.Label lbl_Simulation;
        private System.Windows.Forms.Panel pnl_AnalogOutputOut;
        private System.Windows.Forms.Label lbl_U1;
        private System.Windows.Forms.ComboBox cbx_OutStatus;
        private System.Windows.Forms.Label lbl_OutStatus;
        private System.Windows.Forms.ComboBox cbx_OutQuality;
        private System.Windows.Forms.Label lbl_OutQuality;
        private System.Windows.Forms.TextBox tbx_OutValue;
        private System.Windows.Forms.Label lbl_OutValue;
        private System.Windows.Forms.Label lbl_AnalogOutputOut;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Panel panel5;
        private System.Windows.Forms.Panel pnl_Limits;
        private System.Windows.Forms.Label lbl_Channel;
        private System.Windows.Forms.Label lbl_ChannelSettings;
        private System.Windows.Forms.Label lbl_AnalogOutputConfiguration;
        private System.Windows.Forms.ComboBox cbx_Channel;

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
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.pnl_FailSafe = new System.Windows.Forms.Panel();
            this.lbl_U2 = new System.Windows.Forms.Label();
            this.cbx_FailSafeMode = new System.Windows.Forms.ComboBox();
            this.lbl_FailSafe = new System.Windows.Forms.Label();
            this.lbl_FailSafeMode = new System.Windows.Forms.Label();
            this.tbx_FailSafeValue = new System.Windows.Forms.TextBox();
            this.lbl_FailSafeValue = new System.Windows.Forms.Label();
            this.panel4 = new System.Windows.Forms.Panel();
            this.pnl_Scaling = new System.Windows.Forms.Panel();
            this.lbl_U4 = new System.Windows.Forms.Label();
            this.lbl_U3 = new System.Windows.Forms.Label();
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
            this.btn_WriteToDevice = new System.Windows.Forms.Button();
            this.lbl_Simulation = new System.Windows.Forms.Label();
            this.pnl_AnalogOutputOut = new System.Windows.Forms.Panel();
            this.lbl_U1 = new System.Windows.Forms.Label();
            this.cbx_OutStatus = new System.Windows.Forms.ComboBox();
            this.lbl_OutStatus = new System.Windows.Forms.Label();
            this.cbx_OutQuality = new System.Windows.Forms.ComboBox();
            this.lbl_OutQuality = new System.Windows.Forms.Label();
            this.tbx_OutValue = new System.Windows.Forms.TextBox();
            this.lbl_OutValue = new System.Windows.Forms.Label();
            this.lbl_AnalogOutputOut = new System.Windows.Forms.Label();
            this.panel3 = new System.Windows.Forms.Panel();
            this.panel5 = new System.Windows.Forms.Panel();
            this.pnl_Limits = new System.Windows.Forms.Panel();
            this.cbx_Channel = new System.Windows.Forms.ComboBox();
            this.lbl_Channel = new System.Windows.Forms.Label();
            this.lbl_ChannelSettings = new System.Windows.Forms.Label();
            this.lbl_AnalogOutputConfiguration = new System.Windows.Forms.Label();
            this.pnl_FailSafe.SuspendLayout();
            this.panel4.SuspendLayout();
            this.pnl_Scaling.SuspendLayout();
            this.pnl_Mode.SuspendLayout();
            this.pnl_AnalogOutputOut.SuspendLayout();
            this.panel3.SuspendLayout();
            this.panel5.SuspendLayout();
            this.pnl_Limits.SuspendLayout();
            this.SuspendLayout();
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
            this.pnl_Scaling.Controls.Add(this.lbl_U4);
            this.pnl_Scaling.Controls.Add(this.lbl_U3);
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
            // lbl_U4
            // 
            this.lbl_U4.Location = new System.Drawing.Point(293, 72);
            this.lbl_U4.Name = "lbl_U4";
            this.lbl_U4.Size = new System.Drawing.Size(40, 23);
            this.lbl_U4.TabIndex = 16;
            this.lbl_U4.Text = "lbl_U4";
            this.lbl_U4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lbl_U3
            // 
            this.lbl_U3.Location = new System.Drawing.Point(293, 45);
            this.lbl_U3.Name = "lbl_U3";
            this.lbl_U3.Size = new System.Drawing.Size(40, 23);
            this.lbl_U3.TabIndex = 15;
            this.lbl_U3.Text = "lbl_U3";
            this.lbl_U3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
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
            // btn_WriteToDevice
            // 
            this.btn_WriteToDevice.Location = new System.Drawing.Point(9, 434);
            this.btn_WriteToDevice.Name = "btn_WriteToDevice";
            this.btn_WriteToDevice.Size = new System.Drawing.Size(682, 23);
            this.btn_WriteToDevice.TabIndex = 9;
            this.btn_WriteToDevice.Text = "btn_WriteToDevice";
            this.btn_WriteToDevice.UseVisualStyleBackColor = true;
            this.btn_WriteToDevice.Click += new System.EventHandler(this.btn_WriteToDevice_Click);
            // 
            // lbl_Simulation
            // 
            this.lbl_Simulation.Dock = System.Windows.Forms.DockStyle.Top;
            this.lbl_Simulation.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbl_Simulation.Location = new System.Drawing.Point(0, 0);
            this.lbl_Simulation.Name = "lbl_Simulation";
            this.lbl_Simulation.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
            this.lbl_Simulation.Size = new System.Drawing.Size(700, 30);
            this.lbl_Simulation.TabIndex = 5;
            this.lbl_Simulation.Text = "lbl_Simulation";
            this.lbl_Simulation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnl_AnalogOutputOut
            // 
            this.pnl_AnalogOutputOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.pnl_AnalogOutputOut.Controls.Add(this.lbl_U1);
            this.pnl_AnalogOutputOut.Controls.Add(this.cbx_OutStatus);
            this.pnl_AnalogOutputOut.Controls.Add(this.lbl_OutStatus);
            this.pnl_AnalogOutputOut.Controls.Add(this.cbx_OutQuality);
            this.pnl_AnalogOutputOut.Controls.Add(this.lbl_OutQuality);
            this.pnl_AnalogOutputOut.Controls.Add(this.tbx_OutValue);
            this.pnl_AnalogOutputOut.Controls.Add(this.lbl_OutValue);
            this.pnl_AnalogOutputOut.Controls.Add(this.lbl_AnalogOutputOut);
            this.pnl_AnalogOutputOut.Location = new System.Drawing.Point(10, 48);
            this.pnl_AnalogOutputOut.Name = "pnl_AnalogOutputOut";
            this.pnl_AnalogOutputOut.Size = new System.Drawing.Size(679, 145);
            this.pnl_AnalogOutputOut.TabIndex = 7;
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
            // lbl_AnalogOutputOut
            // 
            this.lbl_AnalogOutputOut.Dock = System.Windows.Forms.DockStyle.Top;
            this.lbl_AnalogOutputOut.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbl_AnalogOutputOut.Location = new System.Drawing.Point(0, 0);
            this.lbl_AnalogOutputOut.Name = "lbl_AnalogOutputOut";
            this.lbl_AnalogOutputOut.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
            this.lbl_AnalogOutputOut.Size = new System.Drawing.Size(677, 30);
            this.lbl_AnalogOutputOut.TabIndex = 1;
            this.lbl_AnalogOutputOut.Text = "lbl_AnalogOutputOut";
            this.lbl_AnalogOutputOut.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // panel3
            // 
            this.panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel3.Controls.Add(this.panel5);
            this.panel3.Controls.Add(this.panel4);
            this.panel3.Controls.Add(this.lbl_AnalogOutputConfiguration);
            this.panel3.Location = new System.Drawing.Point(10, 203);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(680, 225);
            this.panel3.TabIndex = 8;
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
            this.pnl_Limits.Controls.Add(this.cbx_Channel);
            this.pnl_Limits.Controls.Add(this.lbl_Channel);
            this.pnl_Limits.Controls.Add(this.lbl_ChannelSettings);
            this.pnl_Limits.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnl_Limits.Location = new System.Drawing.Point(0, 90);
            this.pnl_Limits.Name = "pnl_Limits";
            this.pnl_Limits.Size = new System.Drawing.Size(333, 103);
            this.pnl_Limits.TabIndex = 2;
            // 
            // cbx_Channel
            // 
            this.cbx_Channel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbx_Channel.Enabled = false;
            this.cbx_Channel.FormattingEnabled = true;
            this.cbx_Channel.Location = new System.Drawing.Point(109, 46);
            this.cbx_Channel.Name = "cbx_Channel";
            this.cbx_Channel.Size = new System.Drawing.Size(180, 21);
            this.cbx_Channel.TabIndex = 14;
            // 
            // lbl_Channel
            // 
            this.lbl_Channel.Location = new System.Drawing.Point(3, 45);
            this.lbl_Channel.Name = "lbl_Channel";
            this.lbl_Channel.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
            this.lbl_Channel.Size = new System.Drawing.Size(100, 23);
            this.lbl_Channel.TabIndex = 13;
            this.lbl_Channel.Text = "lbl_Channel";
            this.lbl_Channel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lbl_ChannelSettings
            // 
            this.lbl_ChannelSettings.Dock = System.Windows.Forms.DockStyle.Top;
            this.lbl_ChannelSettings.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbl_ChannelSettings.Location = new System.Drawing.Point(0, 0);
            this.lbl_ChannelSettings.Name = "lbl_ChannelSettings";
            this.lbl_ChannelSettings.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
            this.lbl_ChannelSettings.Size = new System.Drawing.Size(333, 30);
            this.lbl_ChannelSettings.TabIndex = 1;
            this.lbl_ChannelSettings.Text = "lbl_ChannelSettings";
            this.lbl_ChannelSettings.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lbl_AnalogOutputConfiguration
            // 
            this.lbl_AnalogOutputConfiguration.Dock = System.Windows.Forms.DockStyle.Top;
            this.lbl_AnalogOutputConfiguration.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbl_AnalogOutputConfiguration.Location = new System.Drawing.Point(0, 0);
            this.lbl_AnalogOutputConfiguration.Name = "lbl_AnalogOutputConfiguration";
            this.lbl_AnalogOutputConfiguration.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
            this.lbl_AnalogOutputConfiguration.Size = new System.Drawing.Size(678, 30);
            this.lbl_AnalogOutputConfiguration.TabIndex = 1;
            this.lbl_AnalogOutputConfiguration.Text = "lbl_AnalogOutputConfiguration";
            this.lbl_AnalogOutputConfiguration.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // ProfibusAOUI
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(700, 460);
            this.Controls.Add(this.btn_WriteToDevice);
            this.Controls.Add(this.lbl_Simulation);
            this.Controls.Add(this.pnl_AnalogOutputOut);
            this.Controls.Add(this.panel3);
            this.Name = "ProfibusAOUI";
            this.Size = new System.Drawing.Size(700, 460);
            this.pnl_FailSafe.ResumeLayout(false);
            this.pnl_FailSafe.PerformLayout();
            this.panel4.ResumeLayout(false);
            this.pnl_Scaling.ResumeLayout(false);
            this.pnl_Scaling.PerformLayout();
            this.pnl_Mode.ResumeLayout(false);
            this.pnl_AnalogOutputOut.ResumeLayout(false);
            this.pnl_AnalogOutputOut.PerformLayout();
            this.panel3.ResumeLayout(false);
            this.panel5.ResumeLayout(false);
            this.pnl_Limits.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
