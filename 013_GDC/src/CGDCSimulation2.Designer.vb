<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class CGDCSimulation2
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ParamPanel = New System.Windows.Forms.Panel
        Me.SuspendLayout()
        '
        'ParamPanel
        '
        Me.ParamPanel.AutoScroll = True
        Me.ParamPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ParamPanel.Location = New System.Drawing.Point(0, 35)
        Me.ParamPanel.Name = "ParamPanel"
        Me.ParamPanel.Size = New System.Drawing.Size(600, 415)
        Me.ParamPanel.TabIndex = 5
        '
        'CGDCSimulation2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ParamPanel)
        Me.Name = "CGDCSimulation2"
        Me.TranslatorKey = "CAP_Simulation_GDCLib"
        Me.Controls.SetChildIndex(Me.CJaldetoProgressBar1, 0)
        Me.Controls.SetChildIndex(Me.ParamPanel, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ParamPanel As System.Windows.Forms.Panel
End Class
