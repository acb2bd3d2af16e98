Imports MIDETRA.DTM.PrivateFunctions
Imports JALDETO.Methods
Imports GDC.Tools

''' <summary>
''' The measured values of the device as one screen (CMeasurementValue): the selectors are read
''' from the device first, then the values whose dependencies fit them are shown
''' (CGdcMVUtils.ValidMeasuredValues; the argument layout of CGDCMeasuredValues). Offline the
''' selectors' values at hand decide.
''' </summary>
Friend Class CGDCMeasuredValues2
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    ''' <summary>
    ''' Filled by ShowMeasuredValues from CGdcMVUtils.ValidMeasuredValues. Each entry's ArgIndex
    ''' points into the function's arguments, and ValidArgs picks the arguments through these
    ''' indices, so ValidArgs can only run after the values have been shown.
    ''' </summary>
    Private m_InitialArgsList() As CGdcMVUtils.StartArgs
    ''' <summary>
    ''' Stays Nothing until the values are shown, which is why CommTransactionsFinished,
    ''' SetLanguage, UpdateDataToExternalControl and Close all check it first.
    ''' </summary>
    Private m_MeasuredValues As CMeasurementValue

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)
        Translator.AddDictionaryFile("GDCLibDictionary")
        Translator.RunTranslation(a_env.Language)

        ' The selectors are the arguments strictly between the two markers. For example,
        ' SELECTOR_START at index 2 and SELECTOR_END at index 5 give arguments 3 and 4.
        Dim selectors As New List(Of IFunctionArgument)
        If CGdcMVUtils.ListAvailable(a_args, "SELECTOR_START") Then
            For i As Integer = CGdcMVUtils.ArgIndex(a_args, "SELECTOR_START") + 1 To CGdcMVUtils.ArgIndex(a_args, "SELECTOR_END") - 1
                selectors.Add(a_args(i))
            Next
        End If
        ' Offline the values are shown at once, from the selector values at hand. Online the
        ' selectors are read first and the screen is built in CommTransactionsFinished, which is
        ' raised even if a read fails, or at once if no selector has an item to read.
        If ICommunication Is Nothing Then
            ShowMeasuredValues()
        Else
            ReadFromDevice(selectors.ToArray())
        End If
    End Sub

    ''' <summary>
    ''' The arguments of the shown values, taken from a_parameters by their index.
    ''' </summary>
    Private Function ValidArgs(ByVal a_parameters() As IFunctionArgument) As IFunctionArgument()
        ' The result has the same length and order as m_InitialArgsList, so every ArgIndex must
        ' lie within a_parameters.
        Dim args(m_InitialArgsList.Length - 1) As IFunctionArgument
        For i As Integer = 0 To m_InitialArgsList.Length - 1
            args(i) = a_parameters(m_InitialArgsList(i).ArgIndex)
        Next
        Return args
    End Function

    Private Sub ShowMeasuredValues()
        m_InitialArgsList = CGdcMVUtils.ValidMeasuredValues(FunctionArguments, AppEnvironment, Translator)
        m_MeasuredValues = New CMeasurementValue(ValidArgs(FunctionArguments), AppEnvironment)
        m_MeasuredValues.Dock = DockStyle.Fill
        Controls.Add(m_MeasuredValues)
        m_MeasuredValues.SetLanguage(AppEnvironment.Language)
    End Sub

    ''' <summary>
    ''' This event also follows any later transfer, so the check keeps the values from being built
    ''' twice.
    ''' </summary>
    Private Sub CGDCMeasuredValues2_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        If m_MeasuredValues Is Nothing Then ShowMeasuredValues()
    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        If Not m_MeasuredValues Is Nothing Then m_MeasuredValues.SetLanguage(a_strLanguage)
    End Sub

    Public Overrides Sub UpdateDataToExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.UpdateDataToExternalControl(a_parameters, a_env)
        ' The nested control gets the same subset as when it was built, so its arguments keep
        ' their positions.
        If Not m_MeasuredValues Is Nothing Then m_MeasuredValues.UpdateDataToExternalControl(ValidArgs(a_parameters), a_env)
    End Sub

    Public Overrides Function Close() As Boolean
        ' If the nested control refuses to close, the whole screen stays open and the base Close,
        ' which drops the communication, is skipped.
        If Not m_MeasuredValues Is Nothing AndAlso Not m_MeasuredValues.Close() Then Return False
        Return MyBase.Close()
    End Function
End Class
