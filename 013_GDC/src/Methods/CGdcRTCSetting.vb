Imports System.Globalization
Imports JALDETO.GUI.Controls
Imports MIDETRA.DTM.PrivateFunctions
Imports GDC.Tools

Namespace Methods
''' <summary>
''' Sets the device's real-time clock. Arguments 0 to 5 are its day, month, year, hour, minute and
''' second, read from the device when the screen opens. The user enters a date and time, or takes
''' the computer's; Write checks that they are a real date and a time of day and writes them.
''' </summary>
Friend Class CGdcRTCSetting
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    Private Shared ReadOnly DAYS_IN_MONTH() As Integer = {31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}

    Private m_Fields(5) As CParameterControl
    Private WithEvents m_PCTimeButton As New CJaldetoButton
    Private WithEvents m_WriteButton As New CJaldetoButton

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)
        Translator.AddDictionaryFile("GDCLibDictionary")

        For i As Integer = 0 To m_Fields.Length - 1
            m_Fields(i) = New CParameterControl
            m_Fields(i).SetBounds(32, 32 + 28 * i, 464, 24)
            m_Fields(i).AppEnv = a_env
            m_Fields(i).FuncArg = a_args(i)
            Controls.Add(m_Fields(i))
        Next
        m_PCTimeButton.SetBounds(32, 208, 160, 24)
        m_PCTimeButton.TranslatorKey = "CAP_BtnPCTime"
        m_WriteButton.SetBounds(200, 208, 160, 24)
        m_WriteButton.TranslatorKey = "CAP_BtnWriteRTC"
        m_WriteButton.Enabled = Not ICommunication Is Nothing
        Controls.AddRange(New Control() {m_PCTimeButton, m_WriteButton})
        Translator.RegisterCtrl(m_PCTimeButton)
        Translator.RegisterCtrl(m_WriteButton)
        SetLanguage(a_env.Language)

        ReadFromDevice(m_Fields.Select(Function(f) f.FuncArg).ToArray())
    End Sub

    Private Sub m_PCTimeButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_PCTimeButton.Click
        Dim now As DateTime = DateTime.Now
        Dim parts() As Integer = {now.Day, now.Month, now.Year, now.Hour, now.Minute, now.Second}
        For i As Integer = 0 To m_Fields.Length - 1
            m_Fields(i).Value = parts(i).ToString(CultureInfo.InvariantCulture)
        Next
    End Sub

    Private Sub m_WriteButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_WriteButton.Click
        If Not IsDateAndTime(m_Fields.Select(Function(f) f.IntValue).ToArray()) OrElse _
           m_Fields.Any(Function(f) f.DataState = CParameterControl.e_DataState.ERROR) Then
            AppEnvironment.ShowMessage(Translator.GetEntry("MSG_RTC_InvalidDate"), Translator.GetEntry("CAP_RTCSetting"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
            Return
        End If
        For Each field As CParameterControl In m_Fields
            field.FuncArg.Value = field.Value
        Next
        WriteToDevice(m_Fields.Select(Function(f) f.FuncArg).ToArray())
    End Sub

    ''' <summary>
    ''' Day, month, year, hour, minute and second of a real date and a time of day.
    ''' </summary>
    Private Shared Function IsDateAndTime(ByVal a_Parts() As Integer) As Boolean
        If a_Parts(1) < 1 OrElse a_Parts(1) > 12 Then Return False
        Dim days As Integer = DAYS_IN_MONTH(a_Parts(1) - 1)
        If a_Parts(1) = 2 AndAlso CGDCDataModelUtils.leap_year(a_Parts(2)) Then days = 29
        Return a_Parts(0) >= 1 AndAlso a_Parts(0) <= days AndAlso _
               a_Parts(3) >= 0 AndAlso a_Parts(3) <= 23 AndAlso _
               a_Parts(4) >= 0 AndAlso a_Parts(4) <= 59 AndAlso _
               a_Parts(5) >= 0 AndAlso a_Parts(5) <= 59
    End Function

    Private Sub CGdcRTCSetting_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        For Each field As CParameterControl In m_Fields
            field.Value = field.FuncArg.Value
        Next
    End Sub
End Class
End Namespace
