Option Strict On
Option Explicit On

Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.PrivateFunctions

''' <summary>
''' The device communication of a private function: items are parameters of the DTM, read and
''' written with the DTM's commands through the frame's communication. The results arrive as
''' events, one per item.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CDtmCommunication
    Implements ICommunication

    ''' <summary>
    ''' The result of one item.
    ''' </summary>
    Private Class CItemEventArgs
        Implements IReadItemEventArgs

        Private m_strItem As String
        Private m_strValue As String
        Private m_bOk As Boolean
        Private m_ResponseCode As Byte()

        Public Sub New(ByVal aItem As String, ByVal aValue As String, ByVal abOk As Boolean, ByVal aResponseCode As Byte())
            m_strItem = aItem
            m_strValue = aValue
            m_bOk = abOk
            m_ResponseCode = aResponseCode
        End Sub

        Public ReadOnly Property Item() As String Implements ICommunicationItemEventArgs.Item
            Get
                Return m_strItem
            End Get
        End Property

        Public ReadOnly Property Value() As String Implements IReadItemEventArgs.Value
            Get
                Return m_strValue
            End Get
        End Property

        ''' <summary>
        ''' The device's response code when it refused the item; else empty.
        ''' </summary>
        Public ReadOnly Property ResponseCode() As Byte() Implements ICommunicationItemEventArgs.ResponseCode
            Get
                Return If(m_bOk, New Byte() {}, m_ResponseCode)
            End Get
        End Property

        Public ReadOnly Property ResponseCodeClass() As TResponseCodeClass Implements ICommunicationItemEventArgs.ResponseCodeClass
            Get
                Return If(m_bOk, TResponseCodeClass.rcClassOk, TResponseCodeClass.rcClassError)
            End Get
        End Property

        Public ReadOnly Property ResponseCodeText() As String Implements ICommunicationItemEventArgs.ResponseCodeText
            Get
                If m_bOk Then Return ""
                If m_ResponseCode.Length = 0 OrElse m_ResponseCode(0) = 0 Then Return "Communication error"
                Return "The device refused it with response code " & m_ResponseCode(0)
            End Get
        End Property
    End Class

    Public Event ReadAsyncEvent As ReadAsyncEventHandler Implements ICommunication.ReadAsyncEvent
    Public Event WriteAsyncEvent As WriteAsyncEventHandler Implements ICommunication.WriteAsyncEvent
    Public Event ErrorAsyncEvent As ErrorAsyncEventHandler Implements ICommunication.ErrorAsyncEvent

    Private m_RTContext As CRTContext
    Private m_bError As Boolean = False
    ''' <summary>
    ''' The invoke ids of the function's transfers that have not finished.
    ''' </summary>
    Private m_Transfers As New List(Of String)

    Public Sub New(ByVal aRTContext As CRTContext)
        m_RTContext = aRTContext
    End Sub

    Public ReadOnly Property DeviceCommunicationStatus() As TDeviceConnectionStatus Implements ICommunication.DeviceCommunicationStatus
        Get
            If m_RTContext.Communicator.FdtCommunication Is Nothing Then Return TDeviceConnectionStatus.CMNSTATUS_NOT_PRESENT
            Return If(m_bError, TDeviceConnectionStatus.CMNSTATUS_COMM_ERROR, TDeviceConnectionStatus.CMNSTATUS_ACTIVE)
        End Get
    End Property

    ''' <summary>
    ''' True when the frame has given the DTM its communication; the connection itself is made
    ''' with the first request.
    ''' </summary>
    Public Function openConnection(ByVal aValidateType As TValidateType) As Boolean Implements ICommunication.openConnection
        Return m_RTContext.Communicator.FdtCommunication IsNot Nothing
    End Function

    ''' <summary>
    ''' The connection belongs to the DTM, which keeps it until the frame releases it.
    ''' </summary>
    Public Sub closeConnection() Implements ICommunication.closeConnection
    End Sub

    Public Sub writeAsync(ByVal aItem As String, ByVal aValue As String) Implements ICommunication.writeAsync
        writeAsyncGroup(New String() {aItem}, New String() {aValue})
    End Sub

    Public Sub readAsyncGroup(ByVal aItems As String()) Implements ICommunication.readAsyncGroup
        Transfer(aItems, False)
    End Sub

    ''' <summary>
    ''' Sets the items' values in the data set and writes them to the device.
    ''' </summary>
    Public Sub writeAsyncGroup(ByVal aItems As String(), ByVal aValues As String()) Implements ICommunication.writeAsyncGroup
        Dim parameters As IRTParameterList = m_RTContext.DataModel.GetParameterList()
        For i As Integer = 0 To aItems.Length - 1
            Dim parameter As IRTParameter = parameters.Lookup(aItems(i))
            If parameter IsNot Nothing Then m_RTContext.DataModel.SetParameterValue(parameter, aValues(i))
        Next
        Transfer(aItems, True)
    End Sub

    ''' <summary>
    ''' Aborts the function's own transfers: those that wait are not sent, and none of them
    ''' reports its result. The DTM stays online.
    ''' </summary>
    Public Sub abortAllAsync() Implements ICommunication.abortAllAsync
        SyncLock m_Transfers
            m_RTContext.Communicator.CancelJobs(m_Transfers)
            m_Transfers.Clear()
        End SyncLock
    End Sub

    Private Sub Transfer(ByVal aItems As String(), ByVal abWrite As Boolean)
        Dim invokeId As String = CRTContext.CreateInvokeId()
        SyncLock m_Transfers
            m_Transfers.Add(invokeId)
        End SyncLock
        Dim done As New CRTCommunicator.DTransactionsDone(Sub(id As String, ok As Boolean) Finished(id, aItems, abWrite, ok))
        If Not m_RTContext.DataModel.TransferParameters(invokeId, aItems, abWrite, done) Then
            Finished(invokeId, aItems, abWrite, False)
        End If
    End Sub

    Private Sub Finished(ByVal aInvokeId As String, ByVal aItems As String(), ByVal abWrite As Boolean, ByVal abOk As Boolean)
        SyncLock m_Transfers
            If Not m_Transfers.Remove(aInvokeId) Then Return
        End SyncLock
        m_bError = Not abOk
        Dim parameters As IRTParameterList = m_RTContext.DataModel.GetParameterList()
        Dim response As MIDETRA.DTM.FDT.Comm_HART.CCommHartPacket = TryCast(m_RTContext.Communicator.LastResponse, MIDETRA.DTM.FDT.Comm_HART.CCommHartPacket)
        Dim responseCode As Byte() = If(response Is Nothing, New Byte() {}, New Byte() {response.ResponseCode})
        For Each item As String In aItems
            Dim parameter As IRTParameter = parameters.Lookup(item)
            Dim args As New CItemEventArgs(item, If(parameter Is Nothing, Nothing, parameter.ValueText), abOk AndAlso parameter IsNot Nothing, responseCode)
            If args.ResponseCodeClass = TResponseCodeClass.rcClassError Then
                RaiseEvent ErrorAsyncEvent(args)
            ElseIf abWrite Then
                RaiseEvent WriteAsyncEvent(args)
            Else
                RaiseEvent ReadAsyncEvent(args)
            End If
        Next
    End Sub

End Class
