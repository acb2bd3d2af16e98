Namespace GUI.Controls
Partial Class CSelectionControl
    Inherits System.Windows.Forms.UserControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    Public WithEvents Caption As System.Windows.Forms.Label
    Public WithEvents ComboBox As System.Windows.Forms.ComboBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Caption = New System.Windows.Forms.Label()
        Me.ComboBox = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'Caption
        '
        Me.Caption.Dock = System.Windows.Forms.DockStyle.Left
        Me.Caption.Location = New System.Drawing.Point(0, 0)
        Me.Caption.Name = "Caption"
        Me.Caption.Size = New System.Drawing.Size(160, 21)
        Me.Caption.TabIndex = 0
        Me.Caption.Text = "Caption"
        Me.Caption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ComboBox
        '
        Me.ComboBox.Dock = System.Windows.Forms.DockStyle.Left
        Me.ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox.Location = New System.Drawing.Point(160, 0)
        Me.ComboBox.Name = "ComboBox"
        Me.ComboBox.Size = New System.Drawing.Size(200, 21)
        Me.ComboBox.TabIndex = 1
        '
        'CSelectionControl
        '
        Me.Controls.Add(Me.ComboBox)
        Me.Controls.Add(Me.Caption)
        Me.Name = "CSelectionControl"
        Me.Size = New System.Drawing.Size(360, 21)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
