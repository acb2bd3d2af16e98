' Walks the user through enabling, disabling or changing a device's write-protection password as a
' numbered sequence of wizard states. StateChanged sets up the controls for each state. In state 2
' it starts one of three actions that write function arguments to the device, and the flags those
' actions set tell the CommTransactionsFinished handler which status value means success. That
' handler runs twice per write: the first completion reads the write-protection status back, and
' the second compares it with the expected value, reports the outcome and re-enables Next only on
' success. Communication errors, closing while busy and non-numeric password keys are handled
' separately.
Imports JALDETO.GUI
Imports JALDETO.GUI.Controls
Imports MIDETRA.DTM.PrivateFunctions

''' <summary>
''' Wizard-style method form whose State drives the layout. FunctionArguments are used by position:
''' 0 carries the enable ("1") or disable ("0") request, 1 the new password for a change, 2 the
''' write-protection status read from the device, and 3 the password sent with enable or disable.
''' </summary>
Class CSetPassword
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod

    ''' <summary>
    ''' Action flags: each action method sets at most one of these three to True, so the completion
    ''' handler knows which read-back status counts as success.
    ''' </summary>
    Private m_SetPassword As Boolean
    Private m_ResetPassword As Boolean
    Private m_ChangedPassword As Boolean
    ''' <summary>
    ''' Phase flag for the two-step completion. False means the next CommTransactionsFinished
    ''' follows a write and must start the status read; True means it follows that read and the
    ''' result can be reported.
    ''' </summary>
    Private m_ReadPasswordMode As Boolean

    ''' <summary>
    ''' Cleared before each write so the invalid-password dialog appears at most once per action,
    ''' even if several transactions fail with that code.
    ''' </summary>
    Private m_InvalidPasswordDlgShown As Boolean

    ''' <summary>
    ''' Stays False until InitializeComponent has run. SetLanguage and StateChanged return early
    ''' while it is False, because the controls they touch do not exist yet.
    ''' </summary>
    Private m_ComponentsInitialized As Boolean = False
    ''' <summary>
    ''' Records the state StateChanged last finished with; when an action is refused for lack of a
    ''' connection, 0 is stored here instead of 2.
    ''' </summary>
    Private m_PreviousState As Integer = 0

    ''' <summary>
    ''' Scratch holders for message-box text and caption, overwritten before each use.
    ''' </summary>
    Dim message1 As String
    Dim caption1 As String

    ''' <summary>
    ''' Parameterless constructor for the forms designer: it only builds the controls, without the
    ''' dictionary, translator registration, language or initial state set up by the other
    ''' constructor.
    ''' </summary>
    Protected Sub New()

        '  Required by the Windows Form Designer
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Order matters here. The extra dictionary is added before any lookup, and the controls are
    ''' created before the flag that unlocks SetLanguage and StateChanged is set. The labels are
    ''' registered before the language is applied.
    ''' </summary>
    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)

        ' add dictionary files for this private method
        ' the additional file will be searched for local translations first. If multiple files contain the same key
        ' then the first occurence will de used!
        Me.Translator.AddDictionaryFile("PrFunc_ha45d601")

        '  Required by the Windows Form Designer
        InitializeComponent()

        ' register controls to work with the translator
        m_ComponentsInitialized = True

        Me.Translator.RegisterCtrl(Me.lbl_ProgressBarNext)
        Me.Translator.RegisterCtrl(Me.lbl_Password)
        Me.Translator.RegisterCtrl(Me.lbl_UpdateWPStatus)
        SetLanguage(a_env.Language)

        ' Starts in state 0, which StateChanged handles by hiding the status, password and action
        ' controls and clearing the password box.
        State = 0

    End Sub

 
    ''' <summary>
    ''' Lets the base class translate its own parts first, then sets the three radio-button captions
    ''' directly from the dictionary, since they are not registered with the translator.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        If Not Me.m_ComponentsInitialized Then
            Exit Sub
        End If

        rbt_ChangePassword.Text = Translator.GetEntry("rbt_ChangePassword_Text")
        rbt_DisableWP.Text = Translator.GetEntry("rbt_DisableWP_Text")
        rbt_EnableWP.Text = Translator.GetEntry("rbt_EnableWP_Text")
    End Sub

    ''' <summary>
    ''' Receives the new wizard state. States 0 to 3 each set the visibility of the status, password
    ''' and action controls, and state 2 also starts the selected device action. Any other value
    ''' only updates the step label.
    ''' </summary>
    Protected Overrides Sub StateChanged(ByVal Sender As JALDETO.GUI.Controls.CJaldetoButton, ByVal NewState As Integer)

        If Not m_ComponentsInitialized Then
            Exit Sub
        End If

        ' Step label text comes from a per-state key, e.g. state 2 looks up
        ' "WriteProtection_Step2".
        Me.lbl_ProgressBarNext.TranslatorKey = "WriteProtection_Step" + NewState.ToString
        Me.lbl_ProgressBarNext.SetLanguage(MyBase.Translator)

        Select Case NewState

            Case 0 ' initial state

                lbl_ProgressBarNext.Visible = True

                ' clear the status edit control
                lbl_WriteProtectionStatus.Text = ""
                lbl_WriteProtectionStatus.Visible = False

                ' other controls here
                lbl_Password.Visible = False
                lbl_UpdateWPStatus.Visible = False

                grp_PWAction.Visible = False
                rbt_EnableWP.Visible = False
                rbt_DisableWP.Visible = False
                rbt_ChangePassword.Visible = False
                ' Clearing the box means every return to the initial state starts without a
                ' leftover password.
                tbx_Password.Text = ""

            Case 1  ' perform some action

                lbl_ProgressBarNext.Visible = True

                ' other controls here
                lbl_Password.Visible = True
                lbl_UpdateWPStatus.Visible = True

                ' Maps the status code held in argument 2 to a message key: "0" means disabled,
                ' "1" means enabled, and "250" to "253" each have their own key. Any other value
                ' falls back to the same text as "252".
                Select Case Me.FunctionArguments(2).Value
                    Case "0"
                        lbl_WriteProtectionStatus.Text = Me.Translator.GetEntry("lbl_WriteProtectionStatusDisabled")
                    Case "1"
                        lbl_WriteProtectionStatus.Text = Me.Translator.GetEntry("lbl_WriteProtectionStatusEnabled")
                    Case "250"
                        lbl_WriteProtectionStatus.Text = Me.Translator.GetEntry("lbl_WriteProtectionStatusUnused")
                    Case "251"
                        lbl_WriteProtectionStatus.Text = Me.Translator.GetEntry("lbl_WriteProtectionStatusNotSupported")
                    Case "252"
                        lbl_WriteProtectionStatus.Text = Me.Translator.GetEntry("lbl_WriteProtectionStatusUnknown")
                    Case "253"
                        lbl_WriteProtectionStatus.Text = Me.Translator.GetEntry("lbl_WriteProtectionStatusSpecial")
                    Case Else
                        lbl_WriteProtectionStatus.Text = Me.Translator.GetEntry("lbl_WriteProtectionStatusUnknown")
                End Select

                lbl_WriteProtectionStatus.Visible = True

                ' The action choices appear only in this state, after the current status has been
                ' shown.
                grp_PWAction.Visible = True
                rbt_EnableWP.Visible = True
                rbt_DisableWP.Visible = True
                rbt_ChangePassword.Visible = True
            Case 2
                ' Check whether there's a connection
                If Me.ICommunication Is Nothing Then
                    ' Without a communication object no action can start, so the user is told and
                    ' the wizard drops back to the initial state.
                    lbl_ProgressBarNext.Visible = False
                    Me.AppEnvironment.ShowMessage( _
                            Me.Translator.GetEntry("MsgConnectionNotEstablished"), _
                            Me.Translator.GetEntry("CaptionNoConnection"), _
                            Windows.Forms.MessageBoxButtons.OK, _
                            Windows.Forms.MessageBoxIcon.Error, _
                            Windows.Forms.MessageBoxDefaultButton.Button1)

                    ' back to previous state
                    NewState = 0
                    ' NewState is changed as well, so m_PreviousState below records 0, not 2.
                    Me.State = 0
                Else
                    lbl_ProgressBarNext.Visible = True


                    lbl_WriteProtectionStatus.Visible = False
                    lbl_Password.Visible = False
                    lbl_UpdateWPStatus.Visible = False
                    grp_PWAction.Visible = False
                    rbt_EnableWP.Visible = False
                    rbt_DisableWP.Visible = False
                    rbt_ChangePassword.Visible = False

                    ' The checked radio button picks the action, tested in the order enable,
                    ' disable, change. Each action method sets the flags and starts the transfer
                    ' that the completion handler evaluates.
                    If rbt_EnableWP.Checked Then
                        Call mthSetPassword()
                    ElseIf rbt_DisableWP.Checked Then
                        Call mthResetPassword()
                    ElseIf rbt_ChangePassword.Checked Then
                        Call mthChangePassword()
                    Else
                        ' No action chosen: the user is prompted and the wizard returns to state
                        ' 1, so the status and choices show again.
                        lbl_ProgressBarNext.Visible = False
                        Me.message1 = Me.Translator.GetEntry("msg_WriteProtectionChooseAction")
                        Me.caption1 = Me.Translator.GetEntry("cap_WriteProtectionChooseAction")

                        Me.AppEnvironment.ShowMessage( _
                                  Me.message1, _
                                  Me.caption1, _
                                  Windows.Forms.MessageBoxButtons.OK, _
                                  Windows.Forms.MessageBoxIcon.Information, _
                                  Windows.Forms.MessageBoxDefaultButton.Button1)

                        ' back to previous state
                        Me.State = 1
                        ' Leaving here skips both disabling Next and saving m_PreviousState for
                        ' this refused step.
                        Exit Sub
                    End If
                    ' Next stays disabled after an action is started. The CommTransactionsFinished
                    ' handler re-enables it only after a confirmed result.
                    CJaldetoProgressBar1.NextButtonEnabled = False
                End If

            Case 3  ' restart interface

                ' Refreshes the status text from argument 2, which the completion handler has read
                ' back. The label itself stays hidden in this state.
                Select Case Me.FunctionArguments(2).Value
                    Case "0"
                        lbl_WriteProtectionStatus.Text = Me.Translator.GetEntry("lbl_WriteProtectionStatusDisabled")
                    Case "1"
                        lbl_WriteProtectionStatus.Text = Me.Translator.GetEntry("lbl_WriteProtectionStatusEnabled")
                    Case "250"
                        lbl_WriteProtectionStatus.Text = Me.Translator.GetEntry("lbl_WriteProtectionStatusUnused")
                    Case "251"
                        lbl_WriteProtectionStatus.Text = Me.Translator.GetEntry("lbl_WriteProtectionStatusNotSupported")
                    Case "252"
                        lbl_WriteProtectionStatus.Text = Me.Translator.GetEntry("lbl_WriteProtectionStatusUnknown")
                    Case "253"
                        lbl_WriteProtectionStatus.Text = Me.Translator.GetEntry("lbl_WriteProtectionStatusSpecial")
                    Case Else
                        lbl_WriteProtectionStatus.Text = Me.Translator.GetEntry("lbl_WriteProtectionStatusUnknown")
                End Select

                lbl_ProgressBarNext.Visible = True
                lbl_WriteProtectionStatus.Visible = False
                ' other controls here
                lbl_Password.Visible = False
                lbl_UpdateWPStatus.Visible = False
                grp_PWAction.Visible = False
                rbt_EnableWP.Visible = False
                rbt_DisableWP.Visible = False
                rbt_ChangePassword.Visible = False

        End Select

        ' save current state
        Me.m_PreviousState = NewState

    End Sub

    ''' <summary>
    ''' Refuses to close while the wizard is in any state other than 0, warning the user and
    ''' returning False; only in the initial state does the base Close run.
    ''' </summary>
    Public Overrides Function Close() As Boolean

        If Me.State <> 0 Then
            ' A possible process is still running --> Close should not be possible
            Me.Caption = Me.Translator.GetEntry("CaptionMethodRunning")
            Me.message1 = Me.Translator.GetEntry("MsgMethodRunning")

            Me.AppEnvironment.ShowMessage( _
                    Me.message1, _
                    Me.Caption, _
                    Windows.Forms.MessageBoxButtons.OK, _
                    Windows.Forms.MessageBoxIcon.Warning, _
                    Windows.Forms.MessageBoxDefaultButton.Button1)

            Return False
        Else
            Return MyBase.Close()
        End If

    End Function

    ''' <summary>
    ''' Enable request: sends "1" in argument 0 together with the typed password in argument 3 as
    ''' one transfer. It first clears the read-back phase and marks only the set flag, so the first
    ''' completion triggers a status read and the second expects status "1".
    ''' </summary>
    Private Sub mthSetPassword()
        Me.FunctionArguments(0).Value = "1"
        Me.FunctionArguments(3).Value = Me.tbx_Password.Text
        m_ReadPasswordMode = False
        m_SetPassword = True
        m_ResetPassword = False
        m_InvalidPasswordDlgShown = False
        Me.m_ChangedPassword = False
        Me.WriteToDevice(New IFunctionArgument() {Me.FunctionArguments(0), Me.FunctionArguments(3)})
    End Sub

    ''' <summary>
    ''' Disable request, mirroring mthSetPassword but with "0" in argument 0. Success is reported
    ''' when the read-back status is "0".
    ''' </summary>
    Private Sub mthResetPassword()
        Me.FunctionArguments(0).Value = "0"
        Me.FunctionArguments(3).Value = Me.tbx_Password.Text
        m_ReadPasswordMode = False
        m_SetPassword = False
        m_ResetPassword = True
        m_InvalidPasswordDlgShown = False
        Me.m_ChangedPassword = False
        Me.WriteToDevice(New IFunctionArgument() {Me.FunctionArguments(0), Me.FunctionArguments(3)})
    End Sub

    ''' <summary>
    ''' Reads the status first. A new password is written only when the status is 0, and then only
    ''' argument 1 is sent; after the read-back, success is again status "0".
    ''' </summary>
    Private Sub mthChangePassword()
        Me.ReadFromDevice(New IFunctionArgument() {FunctionArguments(2)})
        If Me.FunctionArguments(2).IntValue = 0 Then
            Me.FunctionArguments(1).Value = Me.tbx_Password.Text
            m_ReadPasswordMode = False
            m_SetPassword = False
            m_ResetPassword = False
            m_InvalidPasswordDlgShown = False
            Me.m_ChangedPassword = True
            Me.WriteToDevice(New IFunctionArgument() {Me.FunctionArguments(1)})
        Else
            ' With a status other than 0 nothing is written, and the user is told the password
            ' cannot be changed under write protection. Next stays disabled, because StateChanged
            ' disables it after this method returns.
            m_SetPassword = False
            m_ResetPassword = False
            Me.m_ChangedPassword = True
            Me.AppEnvironment.ShowMessage( _
                    Me.Translator.GetEntry("msg_ChangePasswordWhileWriteProtected"), "Information", _
                    Windows.Forms.MessageBoxButtons.OK, _
                    Windows.Forms.MessageBoxIcon.Information, _
                    Windows.Forms.MessageBoxDefaultButton.Button1)
        End If
    End Sub

    ''' <summary>
    ''' Runs after each completed device transfer and works in two passes keyed on
    ''' m_ReadPasswordMode. After a write it switches to read mode and reads argument 2. After that
    ''' read it compares the status with the value the pending action expects, shows the matching
    ''' message and raises the update event. The flag is not cleared here; the next action method
    ''' resets it.
    ''' </summary>
    Private Sub CSetPassword_CommTransactionsFinished() _
        Handles Me.CommTransactionsFinished

        ' Second pass: argument 2 now holds the status just read from the device.
        If Me.m_ReadPasswordMode Then
            ' Enabling succeeded only if the status now reads "1".
            If m_SetPassword = True Then
                If Me.FunctionArguments(2).Value = "1" Then
                    Me.AppEnvironment.ShowMessage( _
                            Me.Translator.GetEntry("msg_WriteProtectionSet"), _
                            "Information", _
                            Windows.Forms.MessageBoxButtons.OK, _
                            Windows.Forms.MessageBoxIcon.Information, _
                            Windows.Forms.MessageBoxDefaultButton.Button1)
                    ' Only a confirmed result re-enables Next; a mismatch leaves it disabled.
                    CJaldetoProgressBar1.NextButtonEnabled = True
                Else
                    Me.AppEnvironment.ShowMessage( _
                            Me.Translator.GetEntry("msg_WriteProtectionNotSet"), _
                            "Information", _
                            Windows.Forms.MessageBoxButtons.OK, _
                            Windows.Forms.MessageBoxIcon.Information, _
                            Windows.Forms.MessageBoxDefaultButton.Button1)
                End If

            ElseIf m_ResetPassword = True Then
                ' Disabling succeeded only if the status now reads "0".
                If Me.FunctionArguments(2).Value = "0" Then
                    Me.AppEnvironment.ShowMessage( _
                            Me.Translator.GetEntry("msg_WriteProtectionReset"), _
                            "Information", _
                            Windows.Forms.MessageBoxButtons.OK, _
                            Windows.Forms.MessageBoxIcon.Information, _
                            Windows.Forms.MessageBoxDefaultButton.Button1)
                    CJaldetoProgressBar1.NextButtonEnabled = True
                Else
                    Me.AppEnvironment.ShowMessage( _
                            Me.Translator.GetEntry("msg_WriteProtectionNotReset"), _
                            "Information", _
                            Windows.Forms.MessageBoxButtons.OK, _
                            Windows.Forms.MessageBoxIcon.Information, _
                            Windows.Forms.MessageBoxDefaultButton.Button1)
                End If

            ElseIf Me.m_ChangedPassword Then
                ' A successful change leaves protection off, so success is again status "0".
                If Me.FunctionArguments(2).Value = "0" Then
                    Me.AppEnvironment.ShowMessage( _
                            Me.Translator.GetEntry("msg_PasswordChanged"), _
                            "Information", _
                            Windows.Forms.MessageBoxButtons.OK, _
                            Windows.Forms.MessageBoxIcon.Information, _
                            Windows.Forms.MessageBoxDefaultButton.Button1)
                    CJaldetoProgressBar1.NextButtonEnabled = True
                Else
                    Me.AppEnvironment.ShowMessage( _
                            Me.Translator.GetEntry("msg_PasswordNotChanged"), _
                            "Information", _
                            Windows.Forms.MessageBoxButtons.OK, _
                            Windows.Forms.MessageBoxIcon.Information, _
                            Windows.Forms.MessageBoxDefaultButton.Button1)

                End If
            End If
            ' Raised after every reported result, whether it matched or not.
            Me.RaiseUpdateDataEvent()

        Else
            ' set to read password mode
            m_ReadPasswordMode = True

            ' read password byte
            Me.ReadFromDevice(Me.FunctionArguments(2))
        End If

    End Sub

    ''' <summary>
    ''' Checks the first byte of the response code. &amp;H10 shows the invalid-password message once
    ''' per action, guarded by m_InvalidPasswordDlgShown; &amp;H7 shows the write-protect message
    ''' every time. Other codes show nothing.
    ''' </summary>
    Private Sub CSetPassword_CommTransactionsFinishedWithError( _
            ByVal a_args As MIDETRA.DTM.PrivateFunctions.ICommunicationItemEventArgs) _
        Handles Me.CommTransactionsFinishedWithError

        ' show error dialog if necessary
        If a_args.ResponseCode(0) = &H10 And Me.m_InvalidPasswordDlgShown = False Then
            ' invalid password
            Me.AppEnvironment.ShowMessage( _
                    Me.Translator.GetEntry("msg_InvalidPassword"), _
                    "Information", _
                    Windows.Forms.MessageBoxButtons.OK, _
                    Windows.Forms.MessageBoxIcon.Information, _
                    Windows.Forms.MessageBoxDefaultButton.Button1)

            ' We only want to show this message box once!
            Me.m_InvalidPasswordDlgShown = True
        ElseIf a_args.ResponseCode(0) = &H7 Then
            ' Write protection is activated
            Me.AppEnvironment.ShowMessage( _
                    Me.Translator.GetEntry("msg_DeviceInWriteProtectMode"), _
                    "Information", _
                    Windows.Forms.MessageBoxButtons.OK, _
                    Windows.Forms.MessageBoxIcon.Information, _
                    Windows.Forms.MessageBoxDefaultButton.Button1)
        End If

    End Sub

    ' handle if only numeric input should be accepted (for password tbox)
    Private Sub tbx_Password_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
                Handles tbx_Password.KeyPress
        ' Asc gives the character code. 8 (Backspace) and 48 to 57 (the digits) pass through; for
        ' example, typing "a" (97) falls to Case Else.
        Select Case Asc(e.KeyChar)
            Case 8, 48 To 57 ' Backspace or 0-9
                ' Do nothing to accept
            Case Else
                ' Marking the key as handled stops the text box from inserting the character.
                e.Handled = True
        End Select
    End Sub

End Class
