Imports MIDETRA.DTM.PrivateFunctions
Imports JALDETO.GUI
Imports JALDETO.Methods.MeasurementValueView
Imports JALDETO.Methods.StandardMeasurementValueViews

Namespace Methods
    ''' <summary>
    ''' A screen of measured values (see CMeasuredValuesBusiness for the arguments) that reads them
    ''' from the device every REFRESH_INTERVAL milliseconds while online and shows each good
    ''' reading (ShowReading).
    ''' </summary>
    <CLSCompliant(False)> _
    Public MustInherit Class CRefreshedMeasuredValues
        Inherits CJaldetoAuxPrivateGUIComm

        ''' <summary>
        ''' Milliseconds between ticks. A tick starts a read only when none is pending, so a slow
        ''' device is read less often than this.
        ''' </summary>
        Private Const REFRESH_INTERVAL As Integer = 1000

        ''' <summary>
        ''' Shared with the derived screens: ReadFromDevice gets its Arguments, and each ShowReading
        ''' reads the blocks of its MeasuredValues.
        ''' </summary>
        Protected m_Business As CMeasuredValuesBusiness
        Private WithEvents m_RefreshTimer As New System.Windows.Forms.Timer
        ''' <summary>
        ''' True from a tick's ReadFromDevice until CommTransactionsFinished, so reads never
        ''' overlap; ticks in between are skipped.
        ''' </summary>
        Private m_Reading As Boolean = False
        ''' <summary>
        ''' Set by the error event of the current read and checked when that read finishes; cleared
        ''' when the next read starts.
        ''' </summary>
        Private m_ReadFailed As Boolean = False

        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.New(a_args, a_env)
            m_Business = New CMeasuredValuesBusiness(a_args)
            m_RefreshTimer.Interval = REFRESH_INTERVAL
            ' The timer runs from construction on, but its ticks do nothing while ICommunication
            ' is Nothing.
            m_RefreshTimer.Start()
        End Sub

        Protected MustOverride Sub ShowReading()

        Public Overrides Sub UpdateDataToExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.UpdateDataToExternalControl(a_parameters, a_env)
            ' The base call comes first; then the new arguments are split into blocks again.
            m_Business.SetArguments(a_parameters)
        End Sub

        Public Overrides Function Close() As Boolean
            ' Stopped before the base closes, so no later tick starts a read.
            m_RefreshTimer.Stop()
            Return MyBase.Close()
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then m_RefreshTimer.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        Private Sub m_RefreshTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_RefreshTimer.Tick
            ' Example: a read started at 0 s that finishes at 2.5 s makes the ticks at 1 s and 2 s
            ' return here, so the next read starts at 3 s.
            If ICommunication Is Nothing OrElse m_Reading Then Return
            m_Reading = True
            m_ReadFailed = False
            ' Array.Copy copies references, so the blocks that ShowReading reads hold these same
            ' argument objects.
            ReadFromDevice(m_Business.Arguments)
        End Sub

        Private Sub CRefreshedMeasuredValues_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
            ' Keeps the result of this read from being shown when the read finishes.
            m_ReadFailed = True
        End Sub

        Private Sub CRefreshedMeasuredValues_CommTransactionsFinished() Handles Me.CommTransactionsFinished
            m_Reading = False
            If Not m_ReadFailed Then ShowReading()
        End Sub
    End Class

    ''' <summary>
    ''' Shows measured values, one view per value, read from the device while online. A failed
    ''' reading marks the views; the next good one shows the values again.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Class CMeasurementValue
        Inherits CRefreshedMeasuredValues

        Private m_Presentation As CMeasuredValuesPresentation
        ''' <summary>
        ''' Kept in the same order as the blocks of m_Business.MeasuredValues: view i shows block i.
        ''' </summary>
        Private m_Views As New List(Of IMeasuredValueControl)

        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.New(a_args, a_env)
            m_Presentation = New CMeasuredValuesPresentation(m_Business)
            m_Presentation.Dock = DockStyle.Fill
            Controls.Add(m_Presentation)
            For Each block As IFunctionArgument() In m_Business.MeasuredValues
                ' The kind of each view comes from the display option argument of its block.
                Dim view As IMeasuredValueControl = CreateView(block(CMeasuredValuesBusiness.DISPLAY_OPTION).IntValue)
                Translator.AddDictionaryFile(view.TranslationFilename)
                m_Presentation.FadingControlContainer.Controls.Add(CType(view, Control))
                m_Views.Add(view)
            Next
            ' Shows the handed-over values at once, before the first read.
            ShowReading()
        End Sub

        ''' <summary>
        ''' Display option 1 shows the value without status, 2 as a bar graph without status,
        ''' any other with its status.
        ''' </summary>
        Private Shared Function CreateView(ByVal a_DisplayOption As Integer) As IMeasuredValueControl
            ' Example: option 2 gives a bar graph, while 0 or 7 give the standard view with
            ' status.
            Select Case a_DisplayOption
                Case 1
                    Return New CStandardMeasurementValueViewNoStatus
                Case 2
                    Return New CBargraphMeasurementValueViewNoStatus
                Case Else
                    Return New CStandardMeasurementValueView
            End Select
        End Function

        Protected Overrides Sub ShowReading()
            ' Views are made only in the constructor, but SetArguments may yield another number of
            ' blocks, and Min keeps i valid in both lists. Example: 3 views and 2 blocks update
            ' only views 0 and 1.
            For i As Integer = 0 To Math.Min(m_Views.Count, m_Business.MeasuredValues.Count) - 1
                m_Views(i).UpdateValues(m_Business.MeasuredValues(i))
            Next
        End Sub

        Public Overrides Sub UpdateDataToExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.UpdateDataToExternalControl(a_parameters, a_env)
            ' Runs after the base has split the new arguments, so the views show them.
            ShowReading()
        End Sub

        Private Sub CMeasurementValue_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
            ' The base's handler of the same event sets m_ReadFailed, so CommTransactionsFinished
            ' shows nothing and these marks stay until a good read.
            For Each view As IMeasuredValueControl In m_Views
                view.SetCommError()
            Next
        End Sub
    End Class
End Namespace
