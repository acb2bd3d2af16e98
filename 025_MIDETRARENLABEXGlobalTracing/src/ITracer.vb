Option Strict On

Namespace Global.MIDETRA.DTM.Global.Tracing

''' <summary>
''' The central trace output that CMethodTracer writes through.
''' </summary>
Public Interface ITracer

    ''' <summary>
    ''' Importance of a message, lowest first.
    ''' </summary>
    Enum RTSeverity
        Debug
        Information
        Warning
        Critical
        ' The names that the runtime (rts), the device business (tsc) and the DTM prototypes use.
        Info = Information
        tscNone = Information
        rtsImportant = Warning
        tscMinorError = Warning
        rtsError = Critical
        tscError = Critical
    End Enum

    Sub TraceMessage(ByVal aMessage As String, ByVal aSeverity As RTSeverity, ByVal aSource As String, ByVal preserveNewLines As Boolean)

    ''' <summary>
    ''' Depth of indentation of the following messages.
    ''' </summary>
    Property IndentLevel() As Integer

    ReadOnly Property Enabled() As Boolean

End Interface

''' <summary>
''' Writes each message with its severity and source, indented by IndentLevel, to the trace
''' destination; messages below the trace level are dropped.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CTraceService
    Inherits MarshalByRefObject
    Implements ITracer

    Public Enum TraceDestination
        ''' <summary>No output.</summary>
        None
        ''' <summary>The listeners of System.Diagnostics.Trace.</summary>
        Trace
    End Enum

    Private m_Destination As TraceDestination
    Private m_Level As ITracer.RTSeverity
    Private m_nIndentLevel As Integer = 0

    Public Sub New(ByVal aDestination As TraceDestination, ByVal aLevel As ITracer.RTSeverity)
        m_Destination = aDestination
        m_Level = aLevel
    End Sub

    Public Sub TraceMessage(ByVal aMessage As String, ByVal aSeverity As ITracer.RTSeverity, ByVal aSource As String, ByVal preserveNewLines As Boolean) Implements ITracer.TraceMessage
        If Not Enabled OrElse aSeverity < m_Level Then Return
        Dim sIndent As New String(" "c, 2 * m_nIndentLevel)
        If preserveNewLines Then aMessage = aMessage.Replace(vbLf, vbLf & sIndent)
        System.Diagnostics.Trace.WriteLine(String.Format("[{0}] {1}: {2}{3}", aSeverity, aSource, sIndent, aMessage)) 'NON-NLS
    End Sub

    Public Property IndentLevel() As Integer Implements ITracer.IndentLevel
        Get
            Return m_nIndentLevel
        End Get
        Set(ByVal Value As Integer)
            m_nIndentLevel = Math.Max(0, Value)
        End Set
    End Property

    Public ReadOnly Property Enabled() As Boolean Implements ITracer.Enabled
        Get
            Return m_Destination <> TraceDestination.None
        End Get
    End Property

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

End Class
End Namespace
