Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Threading

Namespace Global.MIDETRA.DTM.Global.Tracing

''' <summary>
''' Hilfsklasse zur vereinfachten Verfolgung von Methodenaufrufen, die 
''' selbst - durch Verwendung des Attribut-Mechanismus - eine (semi-)
''' automatische Verfolgung des aktuellen Ausführungspfades einer
''' Anwendung ermöglicht.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CMethodTracer
    Inherits MarshalByRefObject 'Muss kapselbar sein!

    ''' <summary>
    ''' Schnittstelle zur tatsächlichen (zentralen) Verfolgungsausgabe.
    ''' </summary>
    Protected m_TraceService As ITracer

    ''' <summary>
    ''' Gibt die maximal erfassten Zeichen in der Textwiedergabe der 
    ''' Parameterwerte an.
    ''' </summary>
    Private m_nMaxArgumentLength As Integer

    ''' <summary>
    ''' Alle per Thread verwalteten "Stacks" von MethodBase-Instanzen
    ''' </summary>
    Private m_ThreadMethods As Hashtable

    ''' <summary>
    ''' Anzahl der auf dem Stapel abgelegte MethodTracer.MethodBase-Instanzen
    ''' </summary>
    Private m_nStacked As Integer

    ''' <summary>
    ''' Delegate für das Eintreten in eine Methode
    ''' </summary>
    Private m_EnterMethodDelegate As DEnterLeaveMethod

    ''' <summary>
    ''' Delegate für das Verlassen einer Methode
    ''' </summary>
    Private m_LeaveMethodDelegate As DEnterLeaveMethod

    ''' <summary>
    ''' This is the native Windows thread id, not the managed thread id. It keys the per-thread
    ''' stacks and appears in every output line. Where KERNEL32 is not at hand, CurrentThreadId
    ''' gives the managed thread id instead.
    ''' </summary>
    <DllImport("KERNEL32.DLL")> _
    Private Shared Function GetCurrentThreadId() As Integer
    End Function

    Private Shared m_bNativeThreadId As Boolean = True

    Private Shared Function CurrentThreadId() As Integer
        If m_bNativeThreadId Then
            Try
                Return GetCurrentThreadId()
            Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
                m_bNativeThreadId = False
            End Try
        End If
        Return Thread.CurrentThread.ManagedThreadId
    End Function

    ''' <summary>
    ''' Erzeugt eine neue Instanz.
    ''' </summary>
    ''' <param name="aTraceService">Schnittstelle, über die die eigentliche Ausgabe ermöglicht wird</param>
    Public Sub New(ByVal aTraceService As ITracer)
        m_TraceService = aTraceService
        m_nMaxArgumentLength = 750
        m_ThreadMethods = New Hashtable
        m_nStacked = 0
        m_EnterMethodDelegate = Nothing
        m_LeaveMethodDelegate = Nothing
    End Sub

    ''' <summary>
    ''' Liefert den Stapelspeicher der abgelegten MethodBase-Instanzen
    ''' für den aktuellen Thread.
    ''' </summary>
    Private Function GetMethods() As Stack
        ' Die unterschiedlichen Threads erkennen
        Dim aThreadID = CurrentThreadId()
        ' One stack is created lazily per thread id, so nesting on one thread never mixes with
        ' another. Stacks stay in the table for the life of the instance.
        SyncLock m_ThreadMethods
            GetMethods = CType(m_ThreadMethods(aThreadID), Stack)
            If (GetMethods Is Nothing) Then
                GetMethods = New Stack
                m_ThreadMethods.Add(aThreadID, GetMethods)
            End If
        End SyncLock
    End Function

    ''' <summary>
    ''' Liefert den lesbaren Namen des angegebenen Assemblies.
    ''' </summary>
    Public Shared Function GetAssemblyTitle(ByVal aAssembly As [Assembly]) As String
        Try
            ' Without a title attribute, GetCustomAttribute returns Nothing. Reading Title
            ' then throws and falls back to the simple assembly name.
            Return CType(Attribute.GetCustomAttribute(aAssembly, GetType(AssemblyTitleAttribute)), AssemblyTitleAttribute).Title
        Catch
            Return aAssembly.GetName.Name
        End Try
    End Function

    ''' <summary>
    ''' Erzeugt aus dem Namen der angegebenen Methode eine lesbare
    ''' Ausgabe dieses Namens.
    ''' </summary>
    ''' <param name="aMethod">zu analysierende Methode</param>
    Public Shared Function BuildMethodName(ByVal aMethod As MethodBase) As String
        If (Not aMethod Is Nothing) Then
            ' The type name has no namespace, for example "CConfigFile.GetSection".
            Return aMethod.DeclaringType.Name & "." & aMethod.Name
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Liefert die angegebene Instanz als Textdarstellung zurück. Wird Entsprechend
    ''' der eingetragenen Definition gekürzt. Bei Zeichenketten wird die Textdarstellung
    ''' in in Anführungszeichen gesetzt, Zeilenumbrüche werden ggf. durch Leerzeichen ersetzt.
    ''' </summary>
    ''' <param name="aObj">zu behandelnde Instanz</param>
    ''' <param name="preserveNewLines">wenn True, bleiben Zeilenumbrüche erhalten</param>
    ''' <returns>Textdarstellung des Wertes</returns>
    Protected Overridable Function GetStringRepresentation(ByVal aObj As Object, ByVal preserveNewLines As Boolean) As String
        ' Nothing is shown without quotes and is never truncated.
        If (aObj Is Nothing) Then Return "(Nothing)" 'NON-NLS

        ' Truncation comes before the quotes and the " ..." marker are added, so those are not
        ' counted. For example, a 1000-character string with a limit of 750 yields 750
        ' characters plus 2 quotes plus 4 marker characters, 756 in all.
        GetStringRepresentation = aObj.ToString
        Dim bTruncated As Boolean = False
        ' Zu lange Zeichenfolgen kürzen
        If (GetStringRepresentation.Length > m_nMaxArgumentLength) Then
            GetStringRepresentation = GetStringRepresentation.Substring(0, m_nMaxArgumentLength)
            bTruncated = True
        End If
        If (Not preserveNewLines) Then
            ' Zeilenumbrüche vermeiden
            GetStringRepresentation = GetStringRepresentation.Replace(ControlChars.Cr, " "c)
            GetStringRepresentation = GetStringRepresentation.Replace(ControlChars.Lf, " "c)
        End If
        ' Strings in Anführungszeichen setzen
        If (TypeOf aObj Is String) Then
            GetStringRepresentation = """" & GetStringRepresentation & """"
        End If
        ' Evt. Kürzung kenntlich machen
        If (bTruncated) Then GetStringRepresentation = GetStringRepresentation & " ..."
    End Function

    ''' <summary>
    ''' Gibt den Text mit dem Verfolgungsdienst aus.
    ''' </summary>
    ''' <param name="aSource">Herkunft (laufende Anwendung)</param>
    ''' <param name="aMessage">Text</param>
    ''' <param name="aSeverity">Wichtigkeit</param>
    ''' <param name="preserveNewLines">wenn True, bleiben Zeilenumbrüche erhalten</param>
    ''' <param name="aIndents">Einrückungsänderung nach der Ausgabe</param>
    Protected Overridable Sub PrintOutput(ByVal aSource As String, ByVal aMessage As String, _
                ByVal aSeverity As ITracer.RTSeverity, ByVal preserveNewLines As Boolean, _
                Optional ByVal aIndents As Integer = 0)
        If Not (m_TraceService Is Nothing) Then
            With m_TraceService
                ' A negative change is applied before the output so the leave line aligns with
                ' its enter line. A positive change is applied afterwards so nested calls are
                ' indented beneath the enter line.
                If aIndents < 0 Then .IndentLevel += aIndents
                Dim sThreadName As String = Thread.CurrentThread.Name
                If sThreadName Is Nothing Then sThreadName = "(unnamed)" 'NON-NLS
                ' The source reads like "Title (Thread 1234, 'Main')".
                .TraceMessage(aMessage, aSeverity, String.Format("{2} (Thread {0}, '{1}')", CurrentThreadId.ToString, sThreadName, aSource), preserveNewLines) 'NON-NLS
                If aIndents > 0 Then .IndentLevel += aIndents
            End With
        End If
    End Sub

    ''' <summary>
    ''' Document a method entry
    ''' </summary>
    ''' <param name="aMethod">method being entered</param>
    ''' <param name="aParameters">parameter values</param>
    Public Sub EnterMethod(ByVal aMethod As MethodBase, ByVal ParamArray aParameters() As Object)
        Dim aThreadMethods = GetMethods()
        Dim preserveNewLines = False

        ' Delegaten aufrufen
        If Not (m_EnterMethodDelegate Is Nothing) Then
            ' The delegate receives the depth before the push, so 0 means the outermost traced
            ' method. It runs even when tracing is disabled.
            m_EnterMethodDelegate.Invoke(aMethod, aThreadMethods.Count)
        End If

        ' The push happens whether or not tracing is enabled, so enter and leave stay balanced
        ' when tracing is switched on or off in between.
        aThreadMethods.Push(aMethod)
        m_nStacked += 1

        If (Me.TracingEnabled) Then
            ' Parameterliste ausgeben
            Dim aParameterList = aMethod.GetParameters
            ' A method without parameters gives a zero-length array, and the output shows
            ' "()".
            Dim sArguments(aParameterList.Length - 1) As String
            For nIndex As Integer = 0 To aParameterList.Length - 1
                Dim sValue As String = "(unknown)"
                ' Values are matched to parameters by position. Missing values show
                ' "(unknown)", and values beyond the declared parameters are ignored.
                If Not aParameters Is Nothing AndAlso nIndex <= aParameters.GetUpperBound(0) Then
                    sValue = GetStringRepresentation(aParameters(nIndex), preserveNewLines)
                End If
                sArguments(nIndex) = aParameterList(nIndex).Name & "=" & sValue
            Next nIndex
            PrintOutput(GetAssemblyTitle(aMethod.DeclaringType.Assembly), _
                String.Format("entering method {0}({1})", BuildMethodName(aMethod), String.Join(", ", sArguments)), _
                ITracer.RTSeverity.Debug, preserveNewLines, 1)
        End If
    End Sub

    ''' <summary>
    ''' Document a method exit
    ''' </summary>
    Public Sub LeaveMethod()
        Dim aThreadMethods = GetMethods()

        ' A leave without a matching enter on this thread does nothing: no output, no indent
        ' change and no delegate call.
        If (aThreadMethods.Count > 0) Then
            Dim aMethod As MethodBase = CType(aThreadMethods.Pop(), MethodBase)
            m_nStacked -= 1
            If Me.TracingEnabled Then
                Dim sMethod As String = BuildMethodName(aMethod)
                PrintOutput(GetAssemblyTitle(aMethod.DeclaringType.Assembly), _
                    String.Format("<<< leaving method {0}", sMethod), _
                    ITracer.RTSeverity.Debug, False, -1)
            End If

            ' Delegaten aufrufen
            If Not (m_LeaveMethodDelegate Is Nothing) Then
                ' The depth is taken after the pop, so it equals the value the enter delegate
                ' received for the same method.
                m_LeaveMethodDelegate.Invoke(aMethod, aThreadMethods.Count)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Document a method exit
    ''' </summary>
    ''' <param name="aFunctionResult">function result</param>
    ''' <param name="preserveNewLines">Wenn True, bleiben Zeilenumbrüche erhalten</param>
    Public Sub LeaveMethod(ByVal aFunctionResult As Object, Optional ByVal preserveNewLines As Boolean = False)
        Dim aThreadMethods = GetMethods()

        If (aThreadMethods.Count > 0) Then
            Dim aMethod As MethodBase = CType(aThreadMethods.Pop(), MethodBase)
            m_nStacked -= 1
            If Me.TracingEnabled Then
                Dim sMethod As String = BuildMethodName(aMethod)
                PrintOutput(GetAssemblyTitle(aMethod.DeclaringType.Assembly), _
                    String.Format("<<< leaving method {0}, return-value={1}", sMethod, GetStringRepresentation(aFunctionResult, preserveNewLines)), _
                    ITracer.RTSeverity.Debug, preserveNewLines, -1)
            End If

            ' Delegaten aufrufen
            If Not (m_LeaveMethodDelegate Is Nothing) Then
                ' As in the other overload, this is the same depth that was reported on entry.
                m_LeaveMethodDelegate.Invoke(aMethod, aThreadMethods.Count)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loggt den angegeben Text.
    ''' </summary>
    ''' <param name="preserveNewLines">Wenn True, bleiben Zeilenumbrüche erhalten</param>
    Public Sub ReportMessage(ByVal aMessage As String, _
                Optional ByVal aSeverity As ITracer.RTSeverity = ITracer.RTSeverity.Information, _
                Optional ByVal preserveNewLines As Boolean = False)
        PrintOutput(GetAssemblyTitle(Assembly.GetCallingAssembly), aMessage, aSeverity, preserveNewLines)
    End Sub

    ''' <summary>
    ''' Document a method exit with output
    ''' </summary>
    ''' <param name="aMethod">method to be documented</param>
    ''' <param name="aArgument">result, value or message to output</param>
    ''' <param name="aVerb">classifies the output in relation to the platform method (result from, returns, ...)</param>
    ''' <param name="aSeverity">classifies the output's degree of importance</param>
    ''' <param name="preserveNewLines">Wenn True, bleiben Zeilenumbrüche erhalten</param>
    Public Sub ReportMessage(ByVal aMethod As MethodBase, ByVal aArgument As Object, Optional ByVal aVerb As String = "reports", _
                Optional ByVal aSeverity As ITracer.RTSeverity = ITracer.RTSeverity.Information, Optional ByVal preserveNewLines As Boolean = False)
        Dim sMethod As String
        Dim sTitle As String
        If Not aMethod Is Nothing Then
            sMethod = BuildMethodName(aMethod)
            sTitle = GetAssemblyTitle(aMethod.DeclaringType.Assembly)
        Else
            sMethod = "Untraced method" 'NON-NLS
            sTitle = GetAssemblyTitle(Reflection.Assembly.GetCallingAssembly)
        End If
        Dim sMessage As String = String.Format("{0} {1} {2}", sMethod, aVerb, _
                    GetStringRepresentation(aArgument, preserveNewLines))
        PrintOutput(sTitle, sMessage, aSeverity, preserveNewLines)
    End Sub

    ''' <summary>
    ''' Document an exception
    ''' </summary>
    ''' <param name="aEx">Exception object</param>
    ''' <param name="preserveNewLines">Wenn True, bleiben Zeilenumbrüche erhalten</param>
    Public Sub ReportException(ByVal aEx As Exception, Optional ByVal preserveNewLines As Boolean = False)
        Dim sMessage As String = String.Format("ERROR: Exception of type {0} in {1}. Message: {2}", _
                    aEx.GetType.Name, aEx.Source, GetStringRepresentation(aEx.Message, preserveNewLines))
        PrintOutput(GetAssemblyTitle(Assembly.GetCallingAssembly), sMessage, ITracer.RTSeverity.Critical, preserveNewLines)
    End Sub

    ''' <summary>
    ''' Document an exception
    ''' </summary>
    ''' <param name="aEx">Exception object</param>
    ''' <param name="aMethod">current method</param>
    ''' <param name="preserveNewLines">Wenn True, bleiben Zeilenumbrüche erhalten</param>
    Public Sub ReportException(ByVal aEx As Exception, ByVal aMethod As MethodBase, Optional ByVal preserveNewLines As Boolean = False)
        If Not aMethod Is Nothing Then
            Dim sMessage As String = String.Format("{0} ERROR: Exception of type {1} in {2}. Message: {3}", _
                        BuildMethodName(aMethod), aEx.GetType.Name, aEx.Source, GetStringRepresentation(aEx.Message, preserveNewLines))
            PrintOutput(GetAssemblyTitle(aMethod.DeclaringType.Assembly), sMessage, ITracer.RTSeverity.Critical, preserveNewLines)
        Else
            Dim sMessage As String = String.Format("ERROR: Exception of type {0} in {1}. Message: {2}", _
                        aEx.GetType.Name, aEx.Source, GetStringRepresentation(aEx.Message, preserveNewLines))
            PrintOutput(GetAssemblyTitle(Assembly.GetCallingAssembly), sMessage, ITracer.RTSeverity.Critical, preserveNewLines)
        End If
    End Sub

    ''' <summary>
    ''' Liefert den Index der angegebenen Methode auf dem Ausführungsstapel
    ''' (0 = aktuelle Methode, -1 wenn nicht gefunden).
    ''' </summary>
    ''' <param name="aMethod">Methodeninformation</param>
    Public Function LookupMethod(ByVal aMethod As MethodBase) As Integer
        ' Stack.ToArray puts the top first, so 0 is the current method. For a recursive method
        ' the innermost occurrence is found.
        Return Array.IndexOf(GetMethods.ToArray, aMethod)
    End Function

    ''' <summary>
    ''' Liefert die angegebene MethodBase-Instanz, ohne sie zu entfernen.
    ''' </summary>
    ''' <param name="aCallDepth">Aufruftiefe (0 = aktuelle Methode)</param>
    ''' <returns>die angeforderte Instanz MethodBase (Nothing im Fehlerfalle)</returns>
    Public Function PeekMethod(ByVal aCallDepth As Integer) As MethodBase
        Dim aStack As Stack = GetMethods()
        If ((aCallDepth >= 0) AndAlso (aCallDepth < aStack.Count)) Then
            ' This uses the same top-first order as LookupMethod. The whole stack is copied on
            ' each call.
            Return CType(aStack.ToArray.GetValue(aCallDepth), MethodBase)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Setzt die Standarddauer für die Lebenszeit außer Kraft; die Instanz
    ''' bleibt unbegrenzt erhalten.
    ''' </summary>
    ''' <returns>Nothing</returns>
    Public Overrides Function InitializeLifetimeService() As Object
        ' Returning Nothing gives the remoting lease no expiry, so a reference held from
        ' another application domain stays usable for the life of the domain.
        Return Nothing
    End Function

    ''' <summary>
    ''' Verweis auf den aktuellen Verfolgungsdienst.
    ''' </summary>
    Public Property TraceService() As ITracer
        Get
            Return m_TraceService
        End Get
        Set(ByVal Value As ITracer)
            m_TraceService = Value
        End Set
    End Property

    ''' <summary>
    ''' Flag, das angibt, ob die Verfolgung aktiv ist.
    ''' </summary>
    Protected ReadOnly Property TracingEnabled() As Boolean
        Get
            ' Stack bookkeeping and the delegates continue while this is False; only the
            ' output is suppressed.
            Return Not m_TraceService Is Nothing AndAlso m_TraceService.Enabled
        End Get
    End Property

    ''' <summary>
    ''' Gibt die Information zur aktuellen Methode zurück.
    ''' </summary>
    ReadOnly Property CurrentMethod() As MethodBase
        Get
            Dim aStack As Stack = GetMethods()
            If (aStack.Count > 0) Then
                Return CType(aStack.Peek(), MethodBase)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Delegate-Eigenschaft für den Empfang des MethodExitRequest-Ereignisses
    ''' eines "Proxy"-Klasse.
    ''' </summary>
    Property LeaveMethodDelegate() As DEnterLeaveMethod
        Set(ByVal Value As DEnterLeaveMethod)
            m_LeaveMethodDelegate = Value
        End Set
        Get
            Return m_LeaveMethodDelegate
        End Get
    End Property

    ''' <summary>
    ''' Delegate-Eigenschaft für den Empfang des EnterMethodRequest-Ereignisses
    ''' eines "Proxy"-Klasse.
    ''' </summary>
    Property EnterMethodDelegate() As DEnterLeaveMethod
        Set(ByVal Value As DEnterLeaveMethod)
            m_EnterMethodDelegate = Value
        End Set
        Get
            Return m_EnterMethodDelegate
        End Get
    End Property

    ''' <summary>
    ''' Maximale Zeichenanzahl in der Textdarstellung eines Parameterwertes.
    ''' </summary>
    Property MaxArgumentLength() As Integer
        Set(ByVal Value As Integer)
            ' Values below 10 are raised to 10, and there is no upper bound.
            If Value < 10 Then Value = 10 'mindestens 10 Zeichen
            m_nMaxArgumentLength = Value
        End Set
        Get
            Return m_nMaxArgumentLength
        End Get
    End Property

    ''' <summary>
    ''' aCallDepth is the number of this thread's traced methods below aMethod, with 0 for the
    ''' outermost.
    ''' </summary>
    Public Delegate Sub DEnterLeaveMethod(ByVal aMethod As MethodBase, ByVal aCallDepth As Integer)

End Class 'CMethodTracer
End Namespace
