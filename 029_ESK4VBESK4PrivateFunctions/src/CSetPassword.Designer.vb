Partial Class CSetPassword
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod

    'UserControl1 overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents grp_PWAction As System.Windows.Forms.GroupBox
    Friend WithEvents lbl_Password As JALDETO.GUI.Controls.CJaldetoLabel
    Friend WithEvents tbx_Password As System.Windows.Forms.TextBox
    Friend WithEvents rbt_ChangePassword As System.Windows.Forms.RadioButton
    Friend WithEvents rbt_DisableWP As System.Windows.Forms.RadioButton
    Friend WithEvents rbt_EnableWP As System.Windows.Forms.RadioButton
    Friend WithEvents lbl_UpdateWPStatus As JALDETO.GUI.Controls.CJaldetoLabel
    Friend WithEvents lbl_WriteProtectionStatus As System.Windows.Forms.Label
    Friend WithEvents lbl_ProgressBarNext As JALDETO.GUI.Controls.CJaldetoLabel
  
    'Do not modify the following procedure using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grp_PWAction = New System.Windows.Forms.GroupBox
        Me.lbl_Password = New JALDETO.GUI.Controls.CJaldetoLabel
        Me.tbx_Password = New System.Windows.Forms.TextBox
        Me.rbt_ChangePassword = New System.Windows.Forms.RadioButton
        Me.rbt_DisableWP = New System.Windows.Forms.RadioButton
        Me.rbt_EnableWP = New System.Windows.Forms.RadioButton
        Me.lbl_UpdateWPStatus = New JALDETO.GUI.Controls.CJaldetoLabel
        Me.lbl_WriteProtectionStatus = New System.Windows.Forms.Label
        Me.lbl_ProgressBarNext = New JALDETO.GUI.Controls.CJaldetoLabel
        Me.grp_PWAction.SuspendLayout()
        Me.SuspendLayout()
        '
        'CJaldetoProgressBar1
        '
        Me.CJaldetoProgressBar1.Location = New System.Drawing.Point(0, 398)
        Me.CJaldetoProgressBar1.Size = New System.Drawing.Size(664, 50)
        '
        'grp_PWAction
        '
        Me.grp_PWAction.Controls.Add(Me.lbl_Password)
        Me.grp_PWAction.Controls.Add(Me.tbx_Password)
        Me.grp_PWAction.Controls.Add(Me.rbt_ChangePassword)
        Me.grp_PWAction.Controls.Add(Me.rbt_DisableWP)
        Me.grp_PWAction.Controls.Add(Me.rbt_EnableWP)
        Me.grp_PWAction.Location = New System.Drawing.Point(152, 134)
        Me.grp_PWAction.Name = "grp_PWAction"
        Me.grp_PWAction.Size = New System.Drawing.Size(392, 172)
        Me.grp_PWAction.TabIndex = 17
        Me.grp_PWAction.TabStop = False
        Me.grp_PWAction.Visible = False

        '
        'lbl_Password
        '
        Me.lbl_Password.Caption = "Password"
        Me.lbl_Password.Location = New System.Drawing.Point(48, 136)
        Me.lbl_Password.Name = "lbl_Password"
        Me.lbl_Password.Size = New System.Drawing.Size(80, 24)
        Me.lbl_Password.TabIndex = 0
        Me.lbl_Password.TranslatorKey = "lbl_Password"

        '
        'tbx_Password
        '
        Me.tbx_Password.Location = New System.Drawing.Point(168, 136)
        Me.tbx_Password.MaxLength = 10
        Me.tbx_Password.Name = "tbx_Password"
        Me.tbx_Password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbx_Password.Size = New System.Drawing.Size(184, 20)
        Me.tbx_Password.TabIndex = 3

        '
        'rbt_ChangePassword
        '
        Me.rbt_ChangePassword.Location = New System.Drawing.Point(48, 96)
        Me.rbt_ChangePassword.Name = "rbt_ChangePassword"
        Me.rbt_ChangePassword.Size = New System.Drawing.Size(296, 24)
        Me.rbt_ChangePassword.TabIndex = 2
        Me.rbt_ChangePassword.Visible = False

        '
        'rbt_DisableWP
        '
        Me.rbt_DisableWP.Location = New System.Drawing.Point(48, 56)
        Me.rbt_DisableWP.Name = "rbt_DisableWP"
        Me.rbt_DisableWP.Size = New System.Drawing.Size(296, 24)
        Me.rbt_DisableWP.TabIndex = 1
        Me.rbt_DisableWP.Visible = False

        '
        'rbt_EnableWP
        '
        Me.rbt_EnableWP.Location = New System.Drawing.Point(48, 16)
        Me.rbt_EnableWP.Name = "rbt_EnableWP"
        Me.rbt_EnableWP.Size = New System.Drawing.Size(296, 24)
        Me.rbt_EnableWP.TabIndex = 0
        Me.rbt_EnableWP.Visible = False

        '
        'lbl_UpdateWPStatus
        '
        Me.lbl_UpdateWPStatus.Caption = "CJaldetoLabel"
        Me.lbl_UpdateWPStatus.Location = New System.Drawing.Point(152, 312)
        Me.lbl_UpdateWPStatus.Name = "lbl_UpdateWPStatus"
        Me.lbl_UpdateWPStatus.Size = New System.Drawing.Size(440, 36)
        Me.lbl_UpdateWPStatus.TabIndex = 18
        Me.lbl_UpdateWPStatus.TranslatorKey = "lbl_UpdateWPStatus"
        Me.lbl_UpdateWPStatus.Visible = False
        '
        'lbl_WriteProtectionStatus
        '
        Me.lbl_WriteProtectionStatus.BackColor = System.Drawing.Color.Transparent
        Me.lbl_WriteProtectionStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_WriteProtectionStatus.Location = New System.Drawing.Point(152, 96)
        Me.lbl_WriteProtectionStatus.Name = "lbl_WriteProtectionStatus"
        Me.lbl_WriteProtectionStatus.Size = New System.Drawing.Size(384, 35)
        Me.lbl_WriteProtectionStatus.TabIndex = 16
        Me.lbl_WriteProtectionStatus.Visible = False
        '
        'lbl_ProgressBarNext
        '
        Me.lbl_ProgressBarNext.Caption = "Step"
        Me.lbl_ProgressBarNext.Location = New System.Drawing.Point(40, 47)
        Me.lbl_ProgressBarNext.Name = "lbl_ProgressBarNext"
        Me.lbl_ProgressBarNext.Size = New System.Drawing.Size(576, 69)
        Me.lbl_ProgressBarNext.TabIndex = 17
        Me.lbl_ProgressBarNext.TranslatorKey = "WriteProtection_Step0"
        '
        'CSetPassword
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.Controls.Add(Me.lbl_WriteProtectionStatus)
        Me.Controls.Add(Me.grp_PWAction)
        Me.Controls.Add(Me.lbl_UpdateWPStatus)
        Me.Controls.Add(Me.lbl_ProgressBarNext)
        Me.Name = "CSetPassword"
        Me.ShowErrorDlg = False
        Me.Size = New System.Drawing.Size(664, 448)
        Me.TranslatorKey = "Set / Reset / Change Password"
        Me.Controls.SetChildIndex(Me.CJaldetoProgressBar1, 0)
        Me.Controls.SetChildIndex(Me.lbl_ProgressBarNext, 0)
        Me.Controls.SetChildIndex(Me.lbl_UpdateWPStatus, 0)
        Me.Controls.SetChildIndex(Me.grp_PWAction, 0)
        Me.Controls.SetChildIndex(Me.lbl_WriteProtectionStatus, 0)
        Me.grp_PWAction.ResumeLayout(False)
        Me.grp_PWAction.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
