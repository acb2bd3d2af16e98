' Drives a four-step wizard that enables, disables or changes a device's write-protection
' password. StateChanged shows and hides the controls for each step. Entering step 2 picks the
' action from the checked radio button and writes the matching function arguments to the device.
' When those transactions finish, the completion handler reads the write-protection status back,
' and on the next completion reports whether the action took effect and enables Next. The error
' handler turns device response codes into messages and marks the operation failed, which the
' change-password report relies on; closing is refused unless the wizard is back at step 0.
Namespace ESK4_PrivateFunctions
Partial Friend Class CSetPassword
    'Request: Write Protection & Password
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod

    ''' <summary>
    ''' Each action method sets exactly one of these three flags to True. After the status
    ''' read-back, the completion handler uses them to pick which result check to run.
    ''' </summary>
    Private m_SetPassword As Boolean
    Private m_ResetPassword As Boolean
    Private m_ChangedPassword As Boolean
    ''' <summary>
    ''' False while the action's write is pending. The first completion sets it True and starts the
    ''' status read; the next completion sees it True and reports the result.
    ''' </summary>
    Private m_ReadPasswordMode As Boolean
    ''' <summary>
    ''' Each action method clears this flag. It is set after the first invalid-password message, so
    ''' later code 9 errors in the same action fall through to the silent failure branch.
    ''' </summary>
    Private m_InvalidPasswordDlgShown As Boolean

    ''' <summary>
    ''' Only the public constructor sets this, after InitializeComponent. Until then SetLanguage and
    ''' StateChanged skip every control update, so any call that arrives before the controls exist
    ''' does nothing.
    ''' </summary>
    Private m_ComponentsInitialized As Boolean = False

    Private m_PreviousState As Integer = 0

    ''' <summary>
    ''' Set to True when step 2 starts an action and cleared by any device error. Only the
    ''' change-password report reads it.
    ''' </summary>
    Dim m_SuccessfulOperation As Boolean = True


    ''' <summary>
    ''' Scratch text for message boxes, overwritten before each use.
    ''' </summary>
    Dim message1 As String
    Dim caption1 As String

    ''' <summary>
    ''' Parameterless constructor. m_ComponentsInitialized stays False, so on instances built this
    ''' way, language and step changes leave the controls untouched.
    ''' </summary>
    Protected Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)

        MyBase.New(a_args, a_env)
        ' The dictionary is added before SetLanguage runs below, so its GetEntry lookups can
        ' resolve the keys.
        Translator.AddDictionaryFile("DTMFunctions")

        InitializeComponent()

        ' From here on, SetLanguage and StateChanged act on the controls.
        m_ComponentsInitialized = True

        ' lbl_ProgressBarNext also receives a new TranslatorKey on every step change in
        ' StateChanged.
        Translator.RegisterCtrl(lbl_ProgressBarNext)
        Translator.RegisterCtrl(lbl_Password)
        Translator.RegisterCtrl(lbl_UpdateWPStatus)
        Translator.RegisterCtrl(lbl_NewPassword)
        Translator.RegisterCtrl(lbl_NewPasswordConfirm)
        Translator.RegisterCtrl(lbl_DefaultPassword)

        ' Translates the captions first, then puts the wizard on step 0.
        Me.SetLanguage(a_env.Language)
        MyBase.State = 0
        ' Both radio buttons that act on an existing password show the default-password hint as
        ' their tooltip.
        ToolTip1.SetToolTip(rbt_DisableWP, lbl_DefaultPassword.Text)
        ToolTip1.SetToolTip(rbt_ChangePassword, lbl_DefaultPassword.Text)

    End Sub

    ''' <summary>
    ''' Calls the base first. Only once the controls exist does it re-read each caption from the
    ''' translator and refresh both tooltips from the newly translated default-password label.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)

        MyBase.SetLanguage(a_strLanguage)

        If m_ComponentsInitialized = True Then

            rbt_ChangePassword.Text = Translator.GetEntry("rbt_ChangePassword_Text")
            rbt_DisableWP.Text = Translator.GetEntry("rbt_DisableWP_Text")
            rbt_EnableWP.Text = Translator.GetEntry("rbt_EnableWP_Text")
            grp_ChangePassword.Text = Translator.GetEntry("lbl_grpChangePassword")
            lbl_Password.Text = Translator.GetEntry("lbl_Password")
            lbl_UpdateWPStatus.Text = Translator.GetEntry("lbl_UpdateWPStatus")
            lbl_NewPassword.Text = Translator.GetEntry("lbl_NewPassword")
            lbl_NewPasswordConfirm.Text = Translator.GetEntry("lbl_NewPasswordConfirm")
            lbl_DefaultPassword.Text = Translator.GetEntry("lbl_DefaultPassword")
            ToolTip1.SetToolTip(rbt_DisableWP, lbl_DefaultPassword.Text)
            ToolTip1.SetToolTip(rbt_ChangePassword, lbl_DefaultPassword.Text)

        End If

    End Sub


    ''' <summary>
    ''' Lays out the controls for wizard step NewState. All of it, including the recorded state at
    ''' the end, is skipped until the public constructor has built the controls.
    ''' </summary>
    Protected Overloads Overrides Sub StateChanged(ByVal Sender As JALDETO.GUI.Controls.CJaldetoButton, ByVal NewState As Integer)

        If m_ComponentsInitialized = True Then

            ' The step caption key is built from the state number; for example, state 2 gives
            ' WriteProtection_Step2.
            lbl_ProgressBarNext.TranslatorKey = "WriteProtection_Step" & NewState.ToString
            lbl_ProgressBarNext.SetLanguage(Translator)

            Select Case NewState

                ' Step 0 hides every input and clears the current-password box, so nothing typed
                ' carries over into a new run.
                Case 0
                    'Dialog 1 (Ask User)
                    lbl_ProgressBarNext.Visible = True
                    lbl_WriteProtectionStatus.Text = ""
                    lbl_WriteProtectionStatus.Visible = False
                    lbl_Password.Visible = False
                    lbl_UpdateWPStatus.Visible = False
                    lbl_DefaultPassword.Visible = False

                    grp_PWAction.Visible = False
                    rbt_EnableWP.Visible = False
                    rbt_DisableWP.Visible = False
                    rbt_ChangePassword.Visible = False

                    tbx_Password.Text = ""

                    grp_ChangePassword.Visible = False
                    lbl_NewPassword.Visible = False
                    tbx_NewPassword.Visible = False
                    lbl_NewPasswordConfirm.Visible = False
                    tbx_NewPasswordConfirm.Visible = False

                Case 1
                    'Dialog 2 (User Input)

                    lbl_ProgressBarNext.Visible = True
                    lbl_Password.Visible = True
                    lbl_NewPassword.Visible = True
                    lbl_NewPasswordConfirm.Visible = True
                    lbl_UpdateWPStatus.Visible = True

                    ' FunctionArguments(2) holds the write-protection status as a string. Any
                    ' value not listed, such as "7", shows the unknown text.
                    Select Case FunctionArguments(2).Value
                        Case "0" 'disabled
                            lbl_WriteProtectionStatus.Text = Translator.GetEntry("lbl_WriteProtectionStatusDisabled")
                        Case "1" 'enabled
                            lbl_WriteProtectionStatus.Text = Translator.GetEntry("lbl_WriteProtectionStatusEnabled")
                        Case "250" 'unused
                            lbl_WriteProtectionStatus.Text = Translator.GetEntry("lbl_WriteProtectionStatusUnused")
                        Case "251" 'not supported
                            lbl_WriteProtectionStatus.Text = Translator.GetEntry("lbl_WriteProtectionStatusNotSupported")
                        Case "252" 'unknown
                            lbl_WriteProtectionStatus.Text = Translator.GetEntry("lbl_WriteProtectionStatusUnknown")
                        Case "253" 'special command
                            lbl_WriteProtectionStatus.Text = Translator.GetEntry("lbl_WriteProtectionStatusSpecial")
                        Case Else 'unknown
                            lbl_WriteProtectionStatus.Text = Translator.GetEntry("lbl_WriteProtectionStatusUnknown")
                    End Select
                    lbl_WriteProtectionStatus.Visible = True

                    grp_PWAction.Visible = True
                    rbt_EnableWP.Visible = True
                    rbt_DisableWP.Visible = True
                    rbt_ChangePassword.Visible = True

                    grp_ChangePassword.Visible = True
                    lbl_NewPassword.Visible = True
                    tbx_NewPassword.Visible = True
                    lbl_NewPasswordConfirm.Visible = True
                    tbx_NewPasswordConfirm.Visible = True

                Case 2
                    If ICommunication Is Nothing Then
                        lbl_ProgressBarNext.Visible = False
                        AppEnvironment.ShowMessage(Translator.GetEntry("MsgConnectionNotEstablished"), Translator.GetEntry("CaptionNoConnection"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        ' Return to step 0. NewState is passed ByVal; it keeps m_PreviousState in
                        ' step with the state set here.
                        NewState = 0
                        MyBase.State = 0
                    Else
                        lbl_ProgressBarNext.Visible = True

                        lbl_WriteProtectionStatus.Visible = False

                        lbl_Password.Visible = False

                        grp_ChangePassword.Visible = False
                        lbl_NewPassword.Visible = False
                        tbx_NewPassword.Visible = False
                        lbl_NewPasswordConfirm.Visible = False
                        tbx_NewPasswordConfirm.Visible = False
                        lbl_UpdateWPStatus.Visible = False
                        lbl_DefaultPassword.Visible = False

                        grp_PWAction.Visible = False
                        rbt_EnableWP.Visible = False
                        rbt_DisableWP.Visible = False
                        rbt_ChangePassword.Visible = False

                        ' Reset before the action so that an error from an earlier run does not
                        ' mark this one failed.
                        m_SuccessfulOperation = True

                        'Detect the chosen action and call the appropriate function.
                        'If no action button is checked, the user is asked to choose one.
                        If rbt_EnableWP.Checked = True Then
                            mthSetPassword()
                        ElseIf rbt_DisableWP.Checked = True Then
                            mthResetPassword()
                        ElseIf rbt_ChangePassword.Checked = True Then
                            mthChangePassword()
                        Else
                            lbl_ProgressBarNext.Visible = False
                            Me.message1 = Translator.GetEntry("msg_WriteProtectionChooseAction")
                            Me.caption1 = Translator.GetEntry("cap_WriteProtectionChooseAction")
                            AppEnvironment.ShowMessage(Me.message1, Me.caption1, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                            ' Return to step 1 so an action can be chosen. That pass records the
                            ' state.
                            MyBase.State = 1
                            Exit Sub
                        End If

                        ' Next stays disabled until the reporting pass enables it on success.
                        CJaldetoProgressBar1.NextButtonEnabled = False

                    End If


                ' Step 3 refreshes the status text from FunctionArguments(2), the value the
                ' completion handler re-read from the device, and then hides the inputs.
                Case 3
                    'Dialog 3

                    Select Case FunctionArguments(2).Value
                        Case "0" 'disabled
                            lbl_WriteProtectionStatus.Text = Translator.GetEntry("lbl_WriteProtectionStatusDisabled")
                        Case "1" 'enabled
                            lbl_WriteProtectionStatus.Text = Translator.GetEntry("lbl_WriteProtectionStatusEnabled")
                        Case "250" 'unused
                            lbl_WriteProtectionStatus.Text = Translator.GetEntry("lbl_WriteProtectionStatusUnused")
                        Case "251" 'not supported
                            lbl_WriteProtectionStatus.Text = Translator.GetEntry("lbl_WriteProtectionStatusNotSupported")
                        Case "252" 'unknown
                            lbl_WriteProtectionStatus.Text = Translator.GetEntry("lbl_WriteProtectionStatusUnknown")
                        Case "253" 'special command
                            lbl_WriteProtectionStatus.Text = Translator.GetEntry("lbl_WriteProtectionStatusSpecial")
                        Case Else 'unknown
                            lbl_WriteProtectionStatus.Text = Translator.GetEntry("lbl_WriteProtectionStatusUnknown")
                    End Select

                    lbl_ProgressBarNext.Visible = True
                    lbl_WriteProtectionStatus.Visible = False
                    lbl_Password.Visible = False
                    lbl_UpdateWPStatus.Visible = False
                    lbl_DefaultPassword.Visible = False

                    grp_PWAction.Visible = False
                    rbt_EnableWP.Visible = False
                    rbt_DisableWP.Visible = False
                    rbt_ChangePassword.Visible = False
            End Select

            m_PreviousState = NewState   'remember the previous state

        End If

    End Sub

    ''' <summary>
    ''' While any step other than 0 is active, this tells the user a method is running and returns
    ''' False. At step 0 the base class decides.
    ''' </summary>
    Public Overrides Function Close() As Boolean

        If Me.State <> 0 Then
            Me.Caption = Me.Translator.GetEntry("CaptionMethodRunning")
            Me.message1 = Me.Translator.GetEntry("MsgMethodRunning")
            Me.AppEnvironment.ShowMessage(message1, Me.Caption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Close = False
        Else
            Close = MyBase.Close()
        End If

    End Function

    ''' <summary>
    ''' Enable action: argument 0 is set to "1" and argument 1 to the entered password, and both are
    ''' written. The flags route the later completion to the check that expects status "1".
    ''' </summary>
    Private Sub mthSetPassword()

        MyBase.FunctionArguments(0).Value = "1"
        MyBase.FunctionArguments(1).Value = tbx_Password.Text

        m_ReadPasswordMode = False
        m_SetPassword = True
        m_ResetPassword = False
        m_InvalidPasswordDlgShown = False
        m_ChangedPassword = False
        Call Me.WriteToDevice(MyBase.FunctionArguments(0), MyBase.FunctionArguments(1))

    End Sub

    ''' <summary>
    ''' Disable action: the same as mthSetPassword but with "2" in argument 0, and the completion
    ''' check expects status "0".
    ''' </summary>
    Private Sub mthResetPassword()

        MyBase.FunctionArguments(0).Value = "2"
        MyBase.FunctionArguments(1).Value = tbx_Password.Text

        m_ReadPasswordMode = False
        m_SetPassword = False
        m_ResetPassword = True
        m_InvalidPasswordDlgShown = False
        m_ChangedPassword = False

        Call Me.WriteToDevice(MyBase.FunctionArguments(0), MyBase.FunctionArguments(1))

    End Sub

    ''' <summary>
    ''' Change action: requests a read of the status argument, then writes the current password
    ''' (argument 5), the new password (3) and the confirmation (4). Success is judged by
    ''' m_SuccessfulOperation, not by the status value.
    ''' </summary>
    Private Sub mthChangePassword()

        Call Me.ReadFromDevice(New MIDETRA.DTM.PrivateFunctions.IFunctionArgument() {MyBase.FunctionArguments(2)})

        MyBase.FunctionArguments(5).Value = tbx_Password.Text
        MyBase.FunctionArguments(3).Value = tbx_NewPassword.Text
        MyBase.FunctionArguments(4).Value = tbx_NewPasswordConfirm.Text

        m_ReadPasswordMode = False
        m_SetPassword = False
        m_ResetPassword = False
        m_InvalidPasswordDlgShown = False
        m_ChangedPassword = True

        Call Me.WriteToDevice(MyBase.FunctionArguments(5), MyBase.FunctionArguments(3), MyBase.FunctionArguments(4))

    End Sub


    ''' <summary>
    ''' Runs each time a batch of device transactions completes and works as a two-pass sequence
    ''' keyed on m_ReadPasswordMode: the first pass starts the status read, the second reports.
    ''' </summary>
    Private Sub CSetPassword_CommTransactionsFinished() Handles Me.CommTransactionsFinished

        If m_ReadPasswordMode = True Then

            'EXIT CLAUSE
            If m_SetPassword = True Then

                'check whether write-protection was set

                If FunctionArguments(2).Value = "1" Then
                    ' Status "1" after the read-back means enabling took effect. Only then is Next
                    ' enabled; otherwise the user stays on the current step with Next disabled.
                    AppEnvironment.ShowMessage(Translator.GetEntry("msg_WriteProtectionSet"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    CJaldetoProgressBar1.NextButtonEnabled = True

                Else
                    AppEnvironment.ShowMessage(Translator.GetEntry("msg_WriteProtectionNotSet"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)

                End If


            ElseIf m_ResetPassword = True Then
                ' For disable, success means the re-read status is now "0".
                If FunctionArguments(2).Value = "0" Then
                    AppEnvironment.ShowMessage(Translator.GetEntry("msg_WriteProtectionReset"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    CJaldetoProgressBar1.NextButtonEnabled = True
                Else
                    AppEnvironment.ShowMessage(Translator.GetEntry("msg_WriteProtectionNotReset"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End If
            ElseIf m_ChangedPassword = True Then
                'check whether the password was changed

                If m_SuccessfulOperation = True Then
                    ' Whether a change succeeded depends only on whether the error handler saw a
                    ' failure during this action.
                    AppEnvironment.ShowMessage(Translator.GetEntry("msg_PasswordChanged"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                    CJaldetoProgressBar1.NextButtonEnabled = True
                Else
                    AppEnvironment.ShowMessage(Translator.GetEntry("msg_PasswordNotChanged"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                End If

            End If
            ' Raised after every report, whether or not the action succeeded.
            RaiseUpdateDataEvent()

        Else
            ' First pass: the action's write is done, so switch to read mode and fetch the status.
            ' Its completion re-enters this handler at the reporting branch above.
            m_ReadPasswordMode = True
            Call Me.ReadFromDevice(MyBase.FunctionArguments(2))

        End If

    End Sub

    ''' <summary>
    ''' Called when device transactions end with an error. Every branch clears
    ''' m_SuccessfulOperation, which the change-password report reads.
    ''' </summary>
    Private Sub CSetPassword_CommTransactionsFinishedWithError(ByVal a_args As MIDETRA.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError


        ' Only the first byte of the response code is checked. Codes not listed here show no
        ' message but still mark the operation as failed.
        If a_args.ResponseCode(0) = 9 And m_InvalidPasswordDlgShown = False Then
            'invalid password

            AppEnvironment.ShowMessage(Translator.GetEntry("msg_InvalidPassword"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            ' Later code 9 errors in this action skip this branch, match none of 16, 73 or 74, and
            ' fail silently in the Else branch.
            m_InvalidPasswordDlgShown = True
            m_SuccessfulOperation = False

        ElseIf a_args.ResponseCode(0) = 16 Then
            'device in write protect mode
            AppEnvironment.ShowMessage(Translator.GetEntry("msg_DeviceInWriteProtectMode"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            m_SuccessfulOperation = False

        ElseIf a_args.ResponseCode(0) = 73 Then
            'invalid character code
            AppEnvironment.ShowMessage(Translator.GetEntry("msg_InvalidCharacterCode"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            m_SuccessfulOperation = False

        ElseIf a_args.ResponseCode(0) = 74 Then
            'new password mismatch
            AppEnvironment.ShowMessage(Translator.GetEntry("msg_NewPasswordMismatch"), "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            m_SuccessfulOperation = False

        Else
            m_SuccessfulOperation = False

        End If
    End Sub

    ''' <summary>
    ''' Filters keys in the current-password box. Backspace (8) always passes; other characters pass
    ''' only from 33 to 127. So space (32) and control keys are dropped, while "A" (65) is accepted.
    ''' The new-password boxes have no such filter.
    ''' </summary>
    Private Sub tbx_Password_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbx_Password.KeyPress

        If Asc(e.KeyChar) <> 8 Then
            If Asc(e.KeyChar) < 33 Or Asc(e.KeyChar) > 127 Then
                e.Handled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' These handlers have empty bodies, so the events they receive change no state.
    ''' </summary>
    Private Sub tbx_NewPasswordConfirm_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbx_NewPasswordConfirm.TextChanged

    End Sub

    Private Sub grp_ChangePassword_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles grp_ChangePassword.Enter

    End Sub

    Private Sub tbx_NewPassword_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbx_NewPassword.TextChanged

    End Sub

    Private Sub tbx_Password_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbx_Password.TextChanged

    End Sub

    Private Sub CJaldetoLabel1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub CJaldetoLabel1_Load_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbl_DefaultPassword.Load

    End Sub

End Class
End Namespace
