Imports JALDETO.GUI.Controls

Namespace GUI.Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CSimulationParamControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CParameterControl As JALDETO.GUI.Controls.CParameterControl
    Friend WithEvents SimulationButton As JALDETO.GUI.Controls.CJaldetoButton

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.SimulationButton = New JALDETO.GUI.Controls.CJaldetoButton()
        Me.CParameterControl = New JALDETO.GUI.Controls.CParameterControl()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.SimulationButton)
        Me.Panel1.Controls.Add(Me.CParameterControl)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(576, 21)
        Me.Panel1.TabIndex = 2
        '
        'SimulationButton
        '
        Me.SimulationButton.BackColor = System.Drawing.SystemColors.Control
        Me.SimulationButton.Dock = System.Windows.Forms.DockStyle.Left
        Me.SimulationButton.Location = New System.Drawing.Point(464, 0)
        Me.SimulationButton.Name = "SimulationButton"
        Me.SimulationButton.ParentBackColorWhite = False
        Me.SimulationButton.Size = New System.Drawing.Size(112, 21)
        Me.SimulationButton.TabIndex = 4
        Me.SimulationButton.Text = "Start"
        Me.SimulationButton.TranslatorKey = "CAP_BtnStart"
        Me.SimulationButton.UseVisualStyleBackColor = False
        '
        'CParameterControl
        '
        Me.CParameterControl.Caption = "Parameter Name"
        Me.CParameterControl.ControlType = JALDETO.GUI.Controls.CParameterControl.e_ParamType.Value
        Me.CParameterControl.Conversion = 1.0R
        Me.CParameterControl.Dock = System.Windows.Forms.DockStyle.Left
        Me.CParameterControl.Edit = ""
        Me.CParameterControl.Location = New System.Drawing.Point(0, 0)
        Me.CParameterControl.Name = "CParameterControl"
        Me.CParameterControl.Size = New System.Drawing.Size(464, 24)
        Me.CParameterControl.Splitter1Pos = 30
        Me.CParameterControl.Splitter2Pos = 30
        Me.CParameterControl.StringLength = 256
        Me.CParameterControl.TabIndex = 1
        Me.CParameterControl.Unit = "Unit"
        '
        'CSimulationParamControl
        '
        Me.Controls.Add(Me.Panel1)
        Me.Name = "CSimulationParamControl"
        Me.Size = New System.Drawing.Size(576, 21)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
