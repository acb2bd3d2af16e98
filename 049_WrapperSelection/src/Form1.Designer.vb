Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtBox As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cbWrappers As System.Windows.Forms.ComboBox
    Friend WithEvents btnApply2 As System.Windows.Forms.Button
    Friend WithEvents cbDlls As System.Windows.Forms.ComboBox
    Private components As System.ComponentModel.IContainer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.Label1 = New System.Windows.Forms.Label
        Me.cbWrappers = New System.Windows.Forms.ComboBox
        Me.btnApply2 = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.txtBox = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cbDlls = New System.Windows.Forms.ComboBox
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(304, 64)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "This tool enables / disables a wrapper for DTMs graphical user interface. Only ch" & _
        "ange the current settings if you have serious problems with the graphical user i" & _
        "nterface of the DTM!"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cbWrappers
        '
        Me.cbWrappers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbWrappers.Items.AddRange(New Object() {"CPP Wrapper", "Small Wrapper", "No Wrapper (mscoree.dll)"})
        Me.cbWrappers.Location = New System.Drawing.Point(16, 24)
        Me.cbWrappers.Name = "cbWrappers"
        Me.cbWrappers.Size = New System.Drawing.Size(152, 21)
        Me.cbWrappers.TabIndex = 1
        '
        'btnApply2
        '
        Me.btnApply2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnApply2.ForeColor = System.Drawing.Color.Black
        Me.btnApply2.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnApply2.Location = New System.Drawing.Point(184, 24)
        Me.btnApply2.Name = "btnApply2"
        Me.btnApply2.Size = New System.Drawing.Size(96, 24)
        Me.btnApply2.TabIndex = 2
        Me.btnApply2.Text = "Apply"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Red
        Me.Label2.Location = New System.Drawing.Point(8, 120)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(304, 48)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Warning: Changing the settings below can result in a none working DTM."
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(8, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(304, 48)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "You will need administrator rights to apply the changes."
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cbWrappers)
        Me.GroupBox2.Controls.Add(Me.btnApply2)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 248)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(296, 56)
        Me.GroupBox2.TabIndex = 7
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Wrapper Selection"
        Me.GroupBox2.Visible = False
        '
        'txtBox
        '
        Me.txtBox.Location = New System.Drawing.Point(16, 312)
        Me.txtBox.Multiline = True
        Me.txtBox.Name = "txtBox"
        Me.txtBox.ReadOnly = True
        Me.txtBox.Size = New System.Drawing.Size(296, 120)
        Me.txtBox.TabIndex = 8
        Me.txtBox.Text = ""
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbDlls)
        Me.GroupBox1.Enabled = False
        Me.GroupBox1.Location = New System.Drawing.Point(16, 184)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(296, 56)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Detected DTMs Main DLL"
        '
        'cbDlls
        '
        Me.cbDlls.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbDlls.ItemHeight = 13
        Me.cbDlls.Location = New System.Drawing.Point(16, 24)
        Me.cbDlls.Name = "cbDlls"
        Me.cbDlls.Size = New System.Drawing.Size(264, 21)
        Me.cbDlls.TabIndex = 1
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(328, 445)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.txtBox)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "Wrapper Selection"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
