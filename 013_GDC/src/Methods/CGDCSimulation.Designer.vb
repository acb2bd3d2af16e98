Namespace Methods
Partial Class CGDCSimulation
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ParamPanel As System.Windows.Forms.Panel
    Friend WithEvents ToolTipSimApply As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ParamPanel = New System.Windows.Forms.Panel
        Me.ToolTipSimApply = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'CJaldetoProgressBar1
        '
        Me.CJaldetoProgressBar1.Location = New System.Drawing.Point(0, 478)
        Me.CJaldetoProgressBar1.Size = New System.Drawing.Size(760, 50)
        '
        'ParamPanel
        '
        Me.ParamPanel.AutoScroll = True
        Me.ParamPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ParamPanel.Location = New System.Drawing.Point(0, 35)
        Me.ParamPanel.Name = "ParamPanel"
        Me.ParamPanel.Size = New System.Drawing.Size(760, 493)
        Me.ParamPanel.TabIndex = 4
        '
        'CGDCSimulation
        '
        Me.Caption = "Simulation"
        Me.Controls.Add(Me.ParamPanel)
        Me.Name = "CGDCSimulation"
        Me.Size = New System.Drawing.Size(760, 528)
        Me.TranslatorKey = "CAP_Simulation_GDCLib"
        Me.Controls.SetChildIndex(Me.ParamPanel, 0)
        Me.Controls.SetChildIndex(Me.CJaldetoProgressBar1, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
