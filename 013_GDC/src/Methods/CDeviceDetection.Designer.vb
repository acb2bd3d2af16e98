Namespace Methods
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CDeviceDetection
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Conv_Number As JALDETO.GUI.Controls.CParameterControl
    Friend WithEvents Lbl_Message As System.Windows.Forms.Label
    Friend WithEvents Lbl_Instruction As System.Windows.Forms.Label

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Lbl_Message = New System.Windows.Forms.Label
        Me.Conv_Number = New JALDETO.GUI.Controls.CParameterControl
        Me.Lbl_Instruction = New System.Windows.Forms.Label
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'CJaldetoProgressBar1
        '
        Me.CJaldetoProgressBar1.Location = New System.Drawing.Point(0, 218)
        Me.CJaldetoProgressBar1.Steps = 2
        '
        'Panel3
        '
        Me.Panel3.AutoScroll = True
        Me.Panel3.Controls.Add(Me.Lbl_Message)
        Me.Panel3.Controls.Add(Me.Conv_Number)
        Me.Panel3.Controls.Add(Me.Lbl_Instruction)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 35)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(527, 183)
        Me.Panel3.TabIndex = 34
        '
        'Lbl_Message
        '
        Me.Lbl_Message.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_Message.ForeColor = System.Drawing.Color.Red
        Me.Lbl_Message.Location = New System.Drawing.Point(32, 64)
        Me.Lbl_Message.Name = "Lbl_Message"
        Me.Lbl_Message.Size = New System.Drawing.Size(464, 24)
        Me.Lbl_Message.TabIndex = 14
        Me.Lbl_Message.Text = "Message"
        '
        'Conv_Number
        '
        Me.Conv_Number.Caption = "Parameter Name"
        Me.Conv_Number.ControlType = JALDETO.GUI.Controls.CParameterControl.e_ParamType.[String]
        Me.Conv_Number.Conversion = 1
        Me.Conv_Number.Edit = ""
        Me.Conv_Number.Location = New System.Drawing.Point(32, 96)
        Me.Conv_Number.Name = "Conv_Number"
        Me.Conv_Number.Size = New System.Drawing.Size(464, 24)
        Me.Conv_Number.Splitter1Pos = 25
        Me.Conv_Number.Splitter2Pos = 15
        Me.Conv_Number.StringLength = 256
        Me.Conv_Number.TabIndex = 12
        Me.Conv_Number.Unit = "Unit"
        '
        'Lbl_Instruction
        '
        Me.Lbl_Instruction.Location = New System.Drawing.Point(32, 32)
        Me.Lbl_Instruction.Name = "Lbl_Instruction"
        Me.Lbl_Instruction.Size = New System.Drawing.Size(464, 136)
        Me.Lbl_Instruction.TabIndex = 16
        Me.Lbl_Instruction.Text = "MSG_StartDetection"
        '
        'CDeviceDetection
        '
        Me.AutoScroll = True
        Me.Caption = "Device Detection"
        Me.Controls.Add(Me.Panel3)
        Me.Name = "CDeviceDetection"
        Me.Size = New System.Drawing.Size(527, 268)
        Me.Steps = 2
        Me.TranslatorKey = "CAP_DeviceDetection"
        Me.Controls.SetChildIndex(Me.CJaldetoProgressBar1, 0)
        Me.Controls.SetChildIndex(Me.Panel3, 0)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
