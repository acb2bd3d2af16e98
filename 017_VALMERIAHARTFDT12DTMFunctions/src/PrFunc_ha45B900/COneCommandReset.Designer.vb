Namespace PrFunc_ha45B900

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class COneCommandReset
        Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

        Friend WithEvents Panel2 As System.Windows.Forms.Panel
        Friend WithEvents Panel1 As System.Windows.Forms.Panel
        Friend WithEvents LabelHeadline As System.Windows.Forms.Label
        Friend WithEvents Label1RestFunctionName As System.Windows.Forms.Label
        Friend WithEvents Button1PerformReset As System.Windows.Forms.Button

#Region " Windows Form Designer generated code "

        'Das Windows Form Designer erfordert den folgenden Prozeduraufruf.
        'Die Prozedur kann mit dem Windows Form Designer modifiziert werden.  
        'Die Prozedur nicht mit dem Code-Editor modifizieren.
        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing Then
                    If Not (Me.components Is Nothing) Then
                        Me.components.Dispose()
                    End If
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.Panel2 = New System.Windows.Forms.Panel
            Me.Panel1 = New System.Windows.Forms.Panel
            Me.LabelHeadline = New System.Windows.Forms.Label
            Me.Label1RestFunctionName = New System.Windows.Forms.Label
            Me.Button1PerformReset = New System.Windows.Forms.Button
            Me.Panel1.SuspendLayout()
            Me.SuspendLayout()
            '
            'Panel2
            '
            Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.Panel2.Location = New System.Drawing.Point(0, 295)
            Me.Panel2.Name = "Panel2"
            Me.Panel2.Size = New System.Drawing.Size(750, 34)
            Me.Panel2.TabIndex = 2
            '
            'Panel1
            '
            Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.Panel1.Controls.Add(Me.LabelHeadline)
            Me.Panel1.Location = New System.Drawing.Point(0, 0)
            Me.Panel1.Name = "Panel1"
            Me.Panel1.Size = New System.Drawing.Size(750, 34)
            Me.Panel1.TabIndex = 3
            '
            'LabelHeadline
            '
            Me.LabelHeadline.Location = New System.Drawing.Point(15, 11)
            Me.LabelHeadline.Name = "LabelHeadline"
            Me.LabelHeadline.Size = New System.Drawing.Size(411, 13)
            Me.LabelHeadline.TabIndex = 0
            Me.LabelHeadline.Text = "LabelHeadline"
            '
            'Label1RestFunctionName
            '
            Me.Label1RestFunctionName.Location = New System.Drawing.Point(15, 74)
            Me.Label1RestFunctionName.Name = "Label1RestFunctionName"
            Me.Label1RestFunctionName.Size = New System.Drawing.Size(293, 21)
            Me.Label1RestFunctionName.TabIndex = 4
            Me.Label1RestFunctionName.Text = "Label1RestFunctionName"
            '
            'Button1PerformReset
            '
            Me.Button1PerformReset.Location = New System.Drawing.Point(342, 65)
            Me.Button1PerformReset.Name = "Button1PerformReset"
            Me.Button1PerformReset.Size = New System.Drawing.Size(145, 30)
            Me.Button1PerformReset.TabIndex = 5
            Me.Button1PerformReset.Text = "Button1PerformReset"
            Me.Button1PerformReset.UseVisualStyleBackColor = True
            '
            'CCancelPendingEditSession
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.Controls.Add(Me.Button1PerformReset)
            Me.Controls.Add(Me.Label1RestFunctionName)
            Me.Controls.Add(Me.Panel1)
            Me.Controls.Add(Me.Panel2)
            Me.Name = "CCancelPendingEditSession"
            Me.Size = New System.Drawing.Size(750, 329)
            Me.Panel1.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

#End Region

    End Class

End Namespace
