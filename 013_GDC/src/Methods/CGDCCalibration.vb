Imports JALDETO.GUI.CConst
Imports JALDETO.GUI.Controls
Imports MIDETRA.DTM.PrivateFunctions

Namespace Methods
''' <summary>
''' A calibration wizard with two steps. Step 1 reads the measured value (argument 0) from the
''' device and asks for the reference value (argument 1); step 2 writes the reference value to the
''' device and reads the measured value again. An invalid entry stays in step 1; a failed transfer
''' (shown with the device's response) returns to the start.
''' </summary>
Friend Class CGDCCalibration
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod

    ''' <summary>
    ''' Indexes into the function arguments: the value read from the device and the reference value
    ''' written to it.
    ''' </summary>
    Private Const MEASURED_VALUE As Integer = 0
    Private Const REFERENCE_VALUE As Integer = 1

    Private m_Instruction As New CJaldetoLabel
    Private m_MeasuredValue As New CParameterControl
    Private m_ReferenceValue As New CParameterControl
    ''' <summary>
    ''' StateChanged does nothing until the constructor has set up the controls, so a state change
    ''' before then cannot touch them.
    ''' </summary>
    Private m_ComponentsInitialized As Boolean = False
    ''' <summary>
    ''' Tells CommTransactionsFinished that the finished transfer was the write in step 2, so the
    ''' measured value is read again instead of being shown.
    ''' </summary>
    Private m_Writing As Boolean = False
    ''' <summary>
    ''' Set by the error event, which the base raises before CommTransactionsFinished for the same
    ''' item, so the finish handler sees it and returns to the start.
    ''' </summary>
    Private m_Failed As Boolean = False

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)
        Steps = 2
        TranslatorKey = "CAP_Calibration"
        Translator.AddDictionaryFile("GDCLibDictionary")

        m_Instruction.SetBounds(32, 48, 464, 48)
        m_MeasuredValue.SetBounds(32, 104, 464, 24)
        m_ReferenceValue.SetBounds(32, 136, 464, 24)
        m_MeasuredValue.Enabled = False
        m_MeasuredValue.AppEnv = a_env
        m_MeasuredValue.FuncArg = a_args(MEASURED_VALUE)
        m_ReferenceValue.AppEnv = a_env
        m_ReferenceValue.FuncArg = a_args(REFERENCE_VALUE)
        Controls.AddRange(New Control() {m_Instruction, m_MeasuredValue, m_ReferenceValue})
        Translator.RegisterCtrl(m_Instruction)

        m_ComponentsInitialized = True
        ShowStep("MSG_StartCalibration", False, False)
        SetLanguage(a_env.Language)
    End Sub

    Private Sub ShowStep(ByVal a_Instruction As String, ByVal a_ShowValue As Boolean, ByVal a_ShowEntry As Boolean)
        m_Instruction.TranslatorKey = a_Instruction
        m_Instruction.SetLanguage(Translator)
        m_MeasuredValue.Visible = a_ShowValue
        m_ReferenceValue.Visible = a_ShowEntry
    End Sub

    Protected Overrides Sub StateChanged(ByVal sender As CJaldetoButton, ByVal NewState As Integer)
        If Not m_ComponentsInitialized Then Return
        Select Case NewState
            Case C_STATE_INIT
                ' Returning to the start aborts outstanding transfers so that no late answer acts
                ' on the new state.
                If Not ICommunication Is Nothing Then ICommunication.abortAllAsync()
                ShowStep("MSG_StartCalibration", False, False)
            Case C_STATE_1
                If ICommunication Is Nothing Then
                    AppEnvironment.ShowMessage(Translator.GetEntry("MsgConnectionNotEstablished"), Translator.GetEntry("CaptionNoConnection"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    ' Offline there is nothing to read: a message is shown, the wizard goes back
                    ' to the start, and the step returns before any read.
                    State = C_STATE_INIT
                    Return
                End If
                ShowStep("MSG_InsertReferenceValue", True, True)
                ' Next stays disabled until the read finishes. CommTransactionsFinished enables it
                ' again.
                CJaldetoProgressBar1.NextButtonEnabled = False
                ReadFromDevice(FunctionArguments(MEASURED_VALUE))
            Case C_STATE_2
                ' An invalid entry shows a message and goes back to step 1 without writing.
                If m_ReferenceValue.DataState = CParameterControl.e_DataState.ERROR Then
                    AppEnvironment.ShowMessage(Translator.GetEntry("MSG_Calibration_Value_Invalid"), Translator.GetEntry("CAP_Calibration"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    State = C_STATE_1
                    Return
                End If
                ' WriteToDevice sends the argument's Value, so the entry must be copied into it
                ' first.
                FunctionArguments(REFERENCE_VALUE).Value = m_ReferenceValue.Value
                ShowStep("MSG_WaitForTransaction", True, False)
                CJaldetoProgressBar1.BackButtonEnabled = False
                CJaldetoProgressBar1.NextButtonEnabled = False
                ' Set before the write, because a write with no item to send raises
                ' CommTransactionsFinished at once, and the handler must already know it is
                ' writing.
                m_Writing = True
                WriteToDevice(FunctionArguments(REFERENCE_VALUE))
        End Select
    End Sub

    Private Sub CGDCCalibration_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
        m_Failed = True
    End Sub

    ''' <summary>
    ''' After the write the measured value is read again; after a read it is shown and Next offered.
    ''' </summary>
    Private Sub CGDCCalibration_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        ' Both flags are cleared so that the next run starts clean after a failed read or write.
        If m_Failed Then
            m_Failed = False
            m_Writing = False
            State = C_STATE_INIT
        ElseIf m_Writing Then
            m_Writing = False
            ' m_Writing is already cleared, so this read's finish takes the last branch and shows
            ' the new value.
            ReadFromDevice(FunctionArguments(MEASURED_VALUE))
        Else
            m_MeasuredValue.Value = FunctionArguments(MEASURED_VALUE).Value
            CJaldetoProgressBar1.NextButtonEnabled = True
            ' Only in step 2 does the read follow the write. The wizard then shows the closing
            ' text, and RaiseUpdateDataEvent tells the DTM to take over the arguments, including
            ' the reference value.
            If State = C_STATE_2 Then
                ShowStep("MSG_QuitCalibration_GDCLib", True, False)
                RaiseUpdateDataEvent()
            End If
        End If
    End Sub
End Class
End Namespace
