Namespace ESK4_PrivateFunctions
Partial Class CSetPassword
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    Friend WithEvents lbl_NewPassword As JALDETO.GUI.Controls.CJaldetoLabel
    Friend WithEvents tbx_NewPassword As System.Windows.Forms.TextBox
    Friend WithEvents grp_ChangePassword As System.Windows.Forms.GroupBox
    Friend WithEvents lbl_NewPasswordConfirm As JALDETO.GUI.Controls.CJaldetoLabel
    Friend WithEvents tbx_NewPasswordConfirm As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lbl_DefaultPassword As JALDETO.GUI.Controls.CJaldetoLabel
    Friend WithEvents lbl_ProgressBarNext As JALDETO.GUI.Controls.CJaldetoLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.grp_PWAction = New System.Windows.Forms.GroupBox()
        Me.lbl_Password = New JALDETO.GUI.Controls.CJaldetoLabel()
        Me.tbx_Password = New System.Windows.Forms.TextBox()
        Me.rbt_ChangePassword = New System.Windows.Forms.RadioButton()
        Me.rbt_DisableWP = New System.Windows.Forms.RadioButton()
        Me.rbt_EnableWP = New System.Windows.Forms.RadioButton()
        Me.lbl_UpdateWPStatus = New JALDETO.GUI.Controls.CJaldetoLabel()
        Me.lbl_WriteProtectionStatus = New System.Windows.Forms.Label()
        Me.lbl_ProgressBarNext = New JALDETO.GUI.Controls.CJaldetoLabel()
        Me.lbl_NewPassword = New JALDETO.GUI.Controls.CJaldetoLabel()
        Me.tbx_NewPassword = New System.Windows.Forms.TextBox()
        Me.grp_ChangePassword = New System.Windows.Forms.GroupBox()
        Me.tbx_NewPasswordConfirm = New System.Windows.Forms.TextBox()
        Me.lbl_NewPasswordConfirm = New JALDETO.GUI.Controls.CJaldetoLabel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lbl_DefaultPassword = New JALDETO.GUI.Controls.CJaldetoLabel()
        Me.grp_PWAction.SuspendLayout()
        Me.grp_ChangePassword.SuspendLayout()
        Me.SuspendLayout()
        '
        'CJaldetoProgressBar1
        '
        Me.CJaldetoProgressBar1.Location = New System.Drawing.Point(0, 398)
        Me.CJaldetoProgressBar1.Size = New System.Drawing.Size(737, 50)
        '
        'grp_PWAction
        '
        Me.grp_PWAction.Controls.Add(Me.lbl_Password)
        Me.grp_PWAction.Controls.Add(Me.tbx_Password)
        Me.grp_PWAction.Controls.Add(Me.rbt_ChangePassword)
        Me.grp_PWAction.Controls.Add(Me.rbt_DisableWP)
        Me.grp_PWAction.Controls.Add(Me.rbt_EnableWP)
        Me.grp_PWAction.Location = New System.Drawing.Point(40, 134)
        Me.grp_PWAction.Name = "grp_PWAction"
        Me.grp_PWAction.Size = New System.Drawing.Size(372, 172)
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
        Me.tbx_Password.MaxLength = 8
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
        'lbl_NewPassword
        '
        Me.lbl_NewPassword.Caption = "NewPassword"
        Me.lbl_NewPassword.Location = New System.Drawing.Point(6, 46)
        Me.lbl_NewPassword.Name = "lbl_NewPassword"
        Me.lbl_NewPassword.Size = New System.Drawing.Size(209, 24)
        Me.lbl_NewPassword.TabIndex = 0
        Me.lbl_NewPassword.TranslatorKey = "lbl_NewPassword"
        '
        'tbx_NewPassword
        '
        Me.tbx_NewPassword.Location = New System.Drawing.Point(6, 75)
        Me.tbx_NewPassword.MaxLength = 8
        Me.tbx_NewPassword.Name = "tbx_NewPassword"
        Me.tbx_NewPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbx_NewPassword.Size = New System.Drawing.Size(184, 20)
        Me.tbx_NewPassword.TabIndex = 3
        '
        'grp_ChangePassword
        '
        Me.grp_ChangePassword.Controls.Add(Me.tbx_NewPasswordConfirm)
        Me.grp_ChangePassword.Controls.Add(Me.lbl_NewPasswordConfirm)
        Me.grp_ChangePassword.Controls.Add(Me.lbl_NewPassword)
        Me.grp_ChangePassword.Controls.Add(Me.tbx_NewPassword)
        Me.grp_ChangePassword.Location = New System.Drawing.Point(418, 134)
        Me.grp_ChangePassword.Name = "grp_ChangePassword"
        Me.grp_ChangePassword.Size = New System.Drawing.Size(278, 172)
        Me.grp_ChangePassword.TabIndex = 18
        Me.grp_ChangePassword.TabStop = False
        Me.grp_ChangePassword.Visible = False
        '
        'tbx_NewPasswordConfirm
        '
        Me.tbx_NewPasswordConfirm.Location = New System.Drawing.Point(6, 136)
        Me.tbx_NewPasswordConfirm.MaxLength = 8
        Me.tbx_NewPasswordConfirm.Name = "tbx_NewPasswordConfirm"
        Me.tbx_NewPasswordConfirm.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbx_NewPasswordConfirm.Size = New System.Drawing.Size(184, 20)
        Me.tbx_NewPasswordConfirm.TabIndex = 5
        '
        'lbl_NewPasswordConfirm
        '
        Me.lbl_NewPasswordConfirm.Caption = "NewPasswordConfirm"
        Me.lbl_NewPasswordConfirm.Location = New System.Drawing.Point(6, 107)
        Me.lbl_NewPasswordConfirm.Name = "lbl_NewPasswordConfirm"
        Me.lbl_NewPasswordConfirm.Size = New System.Drawing.Size(230, 24)
        Me.lbl_NewPasswordConfirm.TabIndex = 4
        Me.lbl_NewPasswordConfirm.TranslatorKey = "lbl_NewPasswordConfirm"
        '
        'lbl_DefaultPassword
        '
        Me.lbl_DefaultPassword.Caption = "lbl_DefaultPassword"
        Me.lbl_DefaultPassword.Location = New System.Drawing.Point(152, 354)
        Me.lbl_DefaultPassword.Name = "lbl_DefaultPassword"
        Me.lbl_DefaultPassword.Size = New System.Drawing.Size(440, 36)
        Me.lbl_DefaultPassword.TabIndex = 19
        Me.lbl_DefaultPassword.TranslatorKey = "lbl_DefaultPassword"
        Me.lbl_DefaultPassword.Visible = False
        '
        'CSetPassword
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.Controls.Add(Me.lbl_DefaultPassword)
        Me.Controls.Add(Me.grp_ChangePassword)
        Me.Controls.Add(Me.lbl_WriteProtectionStatus)
        Me.Controls.Add(Me.grp_PWAction)
        Me.Controls.Add(Me.lbl_UpdateWPStatus)
        Me.Controls.Add(Me.lbl_ProgressBarNext)
        Me.Name = "CSetPassword"
        Me.ShowErrorDlg = False
        Me.Size = New System.Drawing.Size(737, 448)
        Me.TranslatorKey = "Set / Reset / Change Password"
        Me.Controls.SetChildIndex(Me.lbl_ProgressBarNext, 0)
        Me.Controls.SetChildIndex(Me.lbl_UpdateWPStatus, 0)
        Me.Controls.SetChildIndex(Me.grp_PWAction, 0)
        Me.Controls.SetChildIndex(Me.lbl_WriteProtectionStatus, 0)
        Me.Controls.SetChildIndex(Me.grp_ChangePassword, 0)
        Me.Controls.SetChildIndex(Me.CJaldetoProgressBar1, 0)
        Me.Controls.SetChildIndex(Me.lbl_DefaultPassword, 0)
        Me.grp_PWAction.ResumeLayout(False)
        Me.grp_PWAction.PerformLayout()
        Me.grp_ChangePassword.ResumeLayout(False)
        Me.grp_ChangePassword.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
