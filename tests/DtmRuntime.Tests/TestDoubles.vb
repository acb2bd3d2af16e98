Option Strict On
Option Explicit On

Imports System.Text.RegularExpressions
Imports System.Threading
Imports Jigfdt.Fdt100
Imports MIDETRA.DTM.DeviceDTM.Business
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.PrivateFunctions

''' <summary>
''' A HART DTM installed in the test data folder.
''' </summary>
Public Class CTestDtm
    Inherits CDeviceDtm

    ''' <summary>
    ''' Both test DTMs read their installation data from the DtmRuntimeTests folder next to the test
    ''' binaries, unless a path is passed.
    ''' </summary>
    Public Shared ReadOnly InstallPath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DtmRuntimeTests")

    ''' <summary>
    ''' aPath lets a test use its own folder, as the config test does. Create runs only after the
    ''' base constructor has stored the context and path.
    ''' </summary>
    Public Sub New(Optional ByVal aPath As String = Nothing)
        MyBase.New(New CDtmContext(), If(aPath, InstallPath))
        Create()
    End Sub
End Class

''' <summary>
''' A Profibus DTM of the same installation.
''' </summary>
Public Class CTestProfibusDtm
    Inherits CDeviceDtm

    Public Sub New()
        MyBase.New(New CDtmContext(), CTestDtm.InstallPath)
        Create()
    End Sub

    ''' <summary>
    ''' This override is the only difference from CTestDtm: it swaps in the Profibus data model,
    ''' which ProfibusTests casts to.
    ''' </summary>
    Protected Overrides Function CreateDataModel(ByVal aRtContext As CRTContext) As CDtmDataModel
        Return New CProfibusDtmDataModel(aRtContext)
    End Function
End Class

Public Class TestFunctions
    ''' <summary>
    ''' The private function linked to RESET: sets its argument (the tag).
    ''' </summary>
    Public Shared Function ResetTag(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
        ' Only the first argument is written, for example "RESET-TT1" for tag TT1. An empty
        ' argument array would fail here.
        a_args(0).Value = "RESET-" & a_env.SystemTag
        Return True
    End Function
End Class

''' <summary>
''' A frame with a device behind its communication: HART command 130 reads and 131 writes
''' Memory(130); a DPV1 read of slot 1 index 10 gives Memory(10). The frame answers at once.
''' </summary>
Public Class CFrame
    Implements IFdtContainer, IDtmEvents, IDtmEvents2, IFdtCommunication

    ''' <summary>
    ''' Keys are HART command 130 or a DPV1 index. Each key must be filled before a transaction
    ''' reads it, or the dictionary lookup throws.
    ''' </summary>
    Public Memory As New Dictionary(Of Integer, Byte())
    ''' <summary>
    ''' Events is written from DTM threads. Add and WaitFor lock on the list itself, and the list is
    ''' also the monitor they wait and pulse on.
    ''' </summary>
    Public Events As New List(Of String)
    ''' <summary>
    ''' The callback is set by ConnectRequest. DisconnectRequest and TransactionRequest use it, so
    ''' they need a prior connect.
    ''' </summary>
    Private m_Callback As IFdtCommunicationEvents
    Private Const HEAD As String = "<FDT xmlns:fdt=""x-schema:FDTDataTypesSchema.xml"" xmlns:hart=""x-schema:FDTHARTCommunicationSchema.xml"" xmlns:PbDpv1Comm=""x-schema:FDTProfibusDPV1CommunicationSchema.xml"">"

    Private Sub Add(ByVal aEvent As String)
        SyncLock Events
            Events.Add(aEvent)
            ' PulseAll wakes every WaitFor that is blocked on Events, so each of them rechecks its
            ' event at once.
            Monitor.PulseAll(Events)
        End SyncLock
    End Sub

    ''' <summary>
    ''' WaitFor returns True at once if the event was already logged, so it does not matter whether
    ''' the event came first. Monitor.Wait releases the lock and wakes on a pulse or after 200 ms,
    ''' so the 20-second deadline is rechecked even when no pulse arrives.
    ''' </summary>
    Public Function WaitFor(ByVal aEvent As String) As Boolean
        Dim timeout As DateTime = DateTime.Now.AddSeconds(20)
        SyncLock Events
            While Not Events.Contains(aEvent)
                If DateTime.Now > timeout Then Return False
                Monitor.Wait(Events, 200)
            End While
        End SyncLock
        Return True
    End Function

    Public Function LockDataSet(ByVal systemTag As String) As Boolean Implements IFdtContainer.LockDataSet
        Return True
    End Function
    Public Function UnlockDataSet(ByVal systemTag As String) As Boolean Implements IFdtContainer.UnlockDataSet
        Return True
    End Function
    Public Sub OnErrorMessage(ByVal systemTag As String, ByVal errorMessage As String) Implements IDtmEvents.OnErrorMessage
        Add("error:" & errorMessage)
    End Sub
    Public Sub OnFunctionChanged(ByVal systemTag As String) Implements IDtmEvents.OnFunctionChanged
    End Sub
    Public Sub OnInvokedFunctionFinished(ByVal invokeId As String, ByVal systemTag As String, ByVal success As Boolean) Implements IDtmEvents.OnInvokedFunctionFinished
        Add("finished:" & invokeId & ":" & success.ToString())
    End Sub
    Public Sub OnUploadFinished(ByVal invokeId As String, ByVal success As Boolean) Implements IDtmEvents.OnUploadFinished
        Add("upload:" & invokeId & ":" & success.ToString())
    End Sub
    Public Sub OnDownloadFinished(ByVal invokeId As String, ByVal success As Boolean) Implements IDtmEvents.OnDownloadFinished
        Add("download:" & invokeId & ":" & success.ToString())
    End Sub
    Public Sub OnOnlineStateChanged(ByVal systemTag As String, ByVal onlineState As Boolean) Implements IDtmEvents.OnOnlineStateChanged
        Add("online:" & onlineState.ToString())
    End Sub
    Public Sub OnParameterChanged(ByVal systemTag As String, ByVal parameter As String) Implements IDtmEvents.OnParameterChanged
    End Sub
    Public Sub OnPreparedToRelease(ByVal systemTag As String) Implements IDtmEvents.OnPreparedToRelease
        Add("released")
    End Sub
    Public Sub OnPreparedToReleaseCommunication(ByVal systemTag As String) Implements IDtmEvents.OnPreparedToReleaseCommunication
        Add("commReleased")
    End Sub
    ''' <summary>
    ''' The frame always refuses save requests from the DTM.
    ''' </summary>
    Public Function SaveRequest(ByVal systemTag As String) As Boolean Implements IDtmEvents.SaveRequest
        Return False
    End Function
    Public Sub OnItemListResponse(ByVal invokeId As String, ByVal response As String) Implements IDtmEvents.OnItemListResponse
    End Sub
    Public Sub OnReadResponse(ByVal invokeId As String, ByVal response As String) Implements IDtmEvents.OnReadResponse
    End Sub
    Public Sub OnWriteResponse(ByVal invokeId As String, ByVal response As String) Implements IDtmEvents.OnWriteResponse
    End Sub
    Public Sub OnStateChanged(ByVal systemTag As String, ByVal stateChange As String) Implements IDtmEvents2.OnStateChanged
    End Sub

    ''' <summary>
    ''' The frame answers before returning, with reference C1. It picks a HART or DPV1
    ''' ConnectResponse depending on whether the request mentions "hart:".
    ''' </summary>
    Public Function ConnectRequest(ByVal callback As IFdtCommunicationEvents, ByVal invokeId As String, ByVal protocolId As String, ByVal fieldbusFrame As String) As Boolean Implements IFdtCommunication.ConnectRequest
        m_Callback = callback
        Dim prefix As String = If(fieldbusFrame.Contains("hart:"), "hart", "PbDpv1Comm")
        callback.OnConnectResponse(invokeId, HEAD & "<" & prefix & ":ConnectResponse communicationReference=""C1"" api=""0"" busAddress=""0""/></FDT>")
        Return True
    End Function

    Public Function DisconnectRequest(ByVal invokeId As String, ByVal fieldbusFrame As String) As Boolean Implements IFdtCommunication.DisconnectRequest
        m_Callback.OnDisconnectResponse(invokeId, HEAD & "</FDT>")
        Return True
    End Function

    Public Function TransactionRequest(ByVal invokeId As String, ByVal fieldbusFrame As String) As Boolean Implements IFdtCommunication.TransactionRequest
        ' The whole frame is logged first, so checks can wait for the exact request XML. byteArray
        ' is empty when the request has none.
        Add("request:" & fieldbusFrame)
        Dim data As String = Regex.Match(fieldbusFrame, "byteArray=""([0-9A-F]*)""").Groups(1).Value
        If fieldbusFrame.Contains("hart:") Then
            ' For HART, command 131 stores its bytes in Memory(130) before the answer is built.
            ' Every HART command answers with Memory(130), so a write is echoed and a later
            ' command 130 reads it back.
            Dim command As Integer = Integer.Parse(Regex.Match(fieldbusFrame, "commandNumber=""(\d+)""").Groups(1).Value)
            If command = 131 Then Memory(130) = CRTConvStr.HexStrToByteArray(data, False)
            m_Callback.OnTransactionResponse(invokeId, HEAD & "<hart:TransactionResponse communicationReference=""C1"" commandNumber=""" & command & """ responseCode=""0""><fdt:CommunicationData byteArray=""" & _
                                             CRTConvStr.ByteArrayToHexStr(Memory(130), False) & """/></hart:TransactionResponse></FDT>")
        Else
            ' Any non-HART frame is treated as a DPV1 read. The parsed index selects
            ' Memory(index), and the answer always names slot 1.
            Dim index As Integer = Integer.Parse(Regex.Match(fieldbusFrame, "index=""(\d+)""").Groups(1).Value)
            m_Callback.OnTransactionResponse(invokeId, HEAD & "<PbDpv1Comm:ReadResponse communicationReference=""C1"" slot=""1"" index=""" & index & """><fdt:CommunicationData byteArray=""" & _
                                             CRTConvStr.ByteArrayToHexStr(Memory(index), False) & """/></PbDpv1Comm:ReadResponse></FDT>")
        End If
        Return True
    End Function

    Public Sub Abort(ByVal communicationReference As String) Implements IFdtCommunication.Abort
    End Sub
End Class

''' <summary>
''' An object for any interface: String members give their method name, interface members a
''' further object of the same kind, Boolean members True.
''' </summary>
Public Class CAnyInterface
    Inherits System.Runtime.Remoting.Proxies.RealProxy

    Public Sub New(ByVal aType As Type)
        MyBase.New(aType)
    End Sub

    Public Shared Function Create(Of T)() As T
        Return CType(New CAnyInterface(GetType(T)).GetTransparentProxy(), T)
    End Function

    ''' <summary>
    ''' The answer is chosen from the return type: a String gets the method name, a Boolean gets
    ''' True, and an interface gets a new proxy built for IDtmExternalControl, whichever interface
    ''' was asked for. Other value types get their default value, and everything else gets Nothing.
    ''' No out arguments are returned.
    ''' </summary>
    Public Overrides Function Invoke(ByVal msg As System.Runtime.Remoting.Messaging.IMessage) As System.Runtime.Remoting.Messaging.IMessage
        Dim call1 As System.Runtime.Remoting.Messaging.IMethodCallMessage = CType(msg, System.Runtime.Remoting.Messaging.IMethodCallMessage)
        Dim returnType As Type = CType(call1.MethodBase, Reflection.MethodInfo).ReturnType
        Dim result As Object = Nothing
        If returnType Is GetType(String) Then
            result = call1.MethodName
        ElseIf returnType Is GetType(Boolean) Then
            result = True
        ElseIf returnType.IsInterface Then
            result = New CAnyInterface(GetType(MIDETRA.DTM.Model.PrivateFunctions.IDtmExternalControl)).GetTransparentProxy()
        ElseIf returnType.IsValueType AndAlso returnType IsNot GetType(Void) Then
            result = Activator.CreateInstance(returnType)
        End If
        Return New System.Runtime.Remoting.Messaging.ReturnMessage(result, Nothing, 0, call1.LogicalCallContext, call1)
    End Function
End Class
