Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports MIDETRA.DTM.Global.Tracing
Imports Xunit

' CMethodTracer writes through CTraceService to the Trace listeners.
Public Class TracingTests

    ''' <summary>
    ''' Traced adds a TextWriterTraceListener to the process-wide Trace listeners only while run
    ''' executes. Finally removes it, so a failing step leaves no listener behind for later tests.
    ''' The tracer writes to the Trace destination at the given level, and the captured text comes
    ''' back split into non-empty lines.
    ''' </summary>
    Private Shared Function Traced(ByVal run As Action(Of CMethodTracer), ByVal level As ITracer.RTSeverity) As String()
        Dim writer As New StringWriter()
        Dim listener As New TextWriterTraceListener(writer)
        Trace.Listeners.Add(listener)
        Try
            run(New CMethodTracer(New CTraceService(CTraceService.TraceDestination.Trace, level)))
            ' The flush happens before the listener is removed, so buffered text reaches the
            ' StringWriter.
            listener.Flush()
        Finally
            Trace.Listeners.Remove(listener)
        End Try
        Return writer.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>
    ''' Measure is the traced method. EnterMethod receives the current MethodBase with the argument
    ''' values so it can name each parameter. LeaveMethod reports the return value, here 21 * 2 =
    ''' 42.
    ''' </summary>
    Private Shared Sub Measure(ByVal tracer As CMethodTracer, ByVal value As Integer)
        tracer.EnterMethod(MethodBase.GetCurrentMethod(), tracer, value)
        tracer.ReportMessage("halfway", ITracer.RTSeverity.Warning)
        tracer.LeaveMethod(value * 2)
    End Sub

    <Fact>
    Public Sub MethodTracer_IndentsInnerMessagesAndNamesSeverity()
        Dim lines = Traced(Sub(t) Measure(t, 21), ITracer.RTSeverity.Debug)
        Assert.Equal(3, lines.Length)
        ' Each line carries a severity tag, the thread id and name, then the text. The warning
        ' logged between enter and leave is indented by two spaces, which marks it as inside the
        ' method.
        Assert.Matches("^\[Debug\] .* \(Thread \d+, '.*'\): entering method TracingTests\.Measure\(tracer=.*, value=21\)$", lines(0))
        Assert.Matches("^\[Warning\] .*\):   halfway$", lines(1))
        Assert.Matches("^\[Debug\] .*\): <<< leaving method TracingTests\.Measure, return-value=42$", lines(2))
    End Sub

End Class
