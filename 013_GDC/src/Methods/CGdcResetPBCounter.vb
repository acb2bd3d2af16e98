Imports JALDETO.GUI.Controls
Imports MIDETRA.DTM.PrivateFunctions

Namespace Methods
''' <summary>
''' Resets the device's PB counter: shows the counter (argument 0, read from the device) and, once
''' the user has confirmed, writes the reset command (argument 1) and reads the counter again.
''' </summary>
Friend Class CGdcResetPBCounter
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    Private Const COUNTER As Integer = 0
    Private Const RESET_COMMAND As Integer = 1

    Private m_Counter As New CParameterControl
    Private WithEvents m_ResetButton As New CJaldetoButton
    Private m_Resetting As Boolean = False

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)
        Translator.AddDictionaryFile("GDCLibDictionary")

        m_Counter.SetBounds(32, 32, 464, 24)
        m_Counter.Enabled = False
        m_Counter.AppEnv = a_env
        m_Counter.FuncArg = a_args(COUNTER)
        m_ResetButton.SetBounds(32, 72, 160, 24)
        m_ResetButton.TranslatorKey = "CAP_BtnResetPBCounter"
        m_ResetButton.Enabled = Not ICommunication Is Nothing
        Controls.AddRange(New Control() {m_Counter, m_ResetButton})
        Translator.RegisterCtrl(m_ResetButton)
        SetLanguage(a_env.Language)

        ReadFromDevice(a_args(COUNTER))
    End Sub

    Private Sub m_ResetButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_ResetButton.Click
        If AppEnvironment.ShowMessage(Translator.GetEntry("MSG_ResetPBCounter"), Translator.GetEntry("CAP_ResetPBCounter"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
            Return
        End If
        m_ResetButton.Enabled = False
        m_Resetting = True
        WriteToDevice(FunctionArguments(RESET_COMMAND))
    End Sub

    ''' <summary>
    ''' After the reset (done or failed) the counter is read again, and then shown.
    ''' </summary>
    Private Sub CGdcResetPBCounter_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        If m_Resetting Then
            m_Resetting = False
            ReadFromDevice(FunctionArguments(COUNTER))
        Else
            m_Counter.Value = FunctionArguments(COUNTER).Value
            m_ResetButton.Enabled = True
        End If
    End Sub
End Class
End Namespace
