Option Strict On
Option Explicit On

Imports MIDETRA.DTM.FDT.Runtime.Comm

''' <summary>
''' Runs the device communication through the frame's IFdtCommunication: connects on the
''' first transaction, sends the transactions one after the other and disconnects on release.
''' The frame's responses arrive through the public On* methods (called by name from the
''' DTM's call queue).
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTCommunicator

    ''' <summary>
    ''' The states move as follows in this class: Connect sets csConnecting, OnConnectResponse sets
    ''' csOnline, ShutdownCommunication sets csDisconnecting, and GoOffline and OnDisconnectResponse
    ''' set csOffline. StartNextJob acts only on csOnline (send) and csOffline (connect). In the
    ''' other two states a new job stays current and waits.
    ''' </summary>
    Public Enum RTCommunicatorCommState
        csOffline
        csConnecting
        csOnline
        csDisconnecting
    End Enum

    Public Delegate Sub DFdtStateChange(ByVal aNewState As CRTDtmInterface.RTDtmFdtState, ByVal aStateParameter As Object)
    Public Delegate Sub DCommStateChange(ByVal aNewState As RTCommunicatorCommState, ByVal aOldState As RTCommunicatorCommState)
    ''' <summary>
    ''' Called once per job with the job's own invoke id. It is called by FinishJob on completion or
    ''' failure, and by FailJobs when the connection is dropped or shut down.
    ''' </summary>
    Public Delegate Sub DTransactionsDone(ByVal aInvokeId As String, ByVal abSuccess As Boolean)

    ''' <summary>
    ''' One ExecuteTransactions call. Index points at the transaction whose request is out or about
    ''' to be sent, and it only moves forward on an accepted response.
    ''' </summary>
    Private Class CRTCommJob
        Public InvokeId As String
        Public Transactions As IList(Of IRTCommTransaction)
        Public Index As Integer
        Public Done As DTransactionsDone
    End Class

    Private m_RTContext As CRTContext
    Private m_FdtCommunication As Jigfdt.Fdt100.IFdtCommunication
    Private m_FdtStateChangeDelegate As DFdtStateChange
    Private m_CommStateChangeDelegate As DCommStateChange
    Private m_CommState As RTCommunicatorCommState = RTCommunicatorCommState.csOffline
    ''' <summary>
    ''' Created anew by each Connect and reused for every packet until the next connect, including
    ''' the disconnect packet built in ShutdownCommunication.
    ''' </summary>
    Private m_Protocol As CRTCommProtocol
    ''' <summary>
    ''' Filled from the connect response and cleared by GoOffline and OnDisconnectResponse. Every
    ''' transaction and disconnect packet carries it, and AbortCommunication only calls the frame's
    ''' Abort while it is non-empty.
    ''' </summary>
    Private m_strCommRef As String = ""
    ''' <summary>
    ''' Also serves as the lock object for m_CurrentJob, so job hand-over and reads of
    ''' CommunicationIsActive see a consistent pair.
    ''' </summary>
    Private m_Jobs As New Queue(Of CRTCommJob)
    Private m_CurrentJob As CRTCommJob
    ''' <summary>
    ''' Id of the single outstanding connect or transaction request. Each send replaces it, so an
    ''' answer to an earlier request (for example a retried one) no longer matches and is dropped.
    ''' </summary>
    Private m_strRequestInvokeId As String = ""
    Private m_strShutdownInvokeId As String = ""
    ''' <summary>
    ''' Number of error answers already resent for the current transaction. It is reset when a job
    ''' starts and after every accepted response.
    ''' </summary>
    Private m_nRetries As Integer = 0
    ''' <summary>
    ''' Written on every matching transaction response before the retry decision. It is Nothing when
    ''' the answer could not be read.
    ''' </summary>
    Private m_LastResponse As CRTCommPacket

    ''' <summary>
    ''' Only the context is kept. FdtCommunication must be assigned before ExecuteTransactions can
    ''' queue anything.
    ''' </summary>
    Public Sub New(ByVal aRTContext As CRTContext)
        m_RTContext = aRTContext
    End Sub

    Public Property FdtCommunication() As Jigfdt.Fdt100.IFdtCommunication
        Get
            Return m_FdtCommunication
        End Get
        Set(ByVal value As Jigfdt.Fdt100.IFdtCommunication)
            m_FdtCommunication = value
        End Set
    End Property

    Public Property FdtStateChangeDelegate() As DFdtStateChange
        Get
            Return m_FdtStateChangeDelegate
        End Get
        Set(ByVal value As DFdtStateChange)
            m_FdtStateChangeDelegate = value
        End Set
    End Property

    Public Property CommStateChangeDelegate() As DCommStateChange
        Get
            Return m_CommStateChangeDelegate
        End Get
        Set(ByVal value As DCommStateChange)
            m_CommStateChangeDelegate = value
        End Set
    End Property

    ''' <summary>
    ''' The device's answer to the last transaction (the failed one when a job has failed).
    ''' </summary>
    Public ReadOnly Property LastResponse() As CRTCommPacket
        Get
            Return m_LastResponse
        End Get
    End Property

    Public ReadOnly Property CommState() As RTCommunicatorCommState
        Get
            Return m_CommState
        End Get
    End Property

    ''' <summary>
    ''' True while connected or while transactions wait.
    ''' </summary>
    Public ReadOnly Property CommunicationIsActive() As Boolean
        Get
            SyncLock m_Jobs
                ' A connecting, online or disconnecting state counts as active even when no job is
                ' running.
                Return m_CommState <> RTCommunicatorCommState.csOffline OrElse m_CurrentJob IsNot Nothing
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Queues the transactions; aDone is called with the result once all have run or one has
    ''' failed. Returns False when no communication is set.
    ''' </summary>
    Public Function ExecuteTransactions(ByVal aInvokeId As String, ByVal aTransactions As IList(Of IRTCommTransaction), ByVal aDone As DTransactionsDone) As Boolean
        ' Nothing is queued in this case and aDone is never called.
        If m_FdtCommunication Is Nothing Then
            Return False
        End If
        SyncLock m_Jobs
            ' A new job starts at Index 0.
            m_Jobs.Enqueue(New CRTCommJob With {.InvokeId = aInvokeId, .Transactions = aTransactions, .Done = aDone})
        End SyncLock
        ' Returns at once if another job is running. This job then starts from FinishJob of the
        ' one before it, keeping jobs strictly in queue order.
        StartNextJob()
        Return True
    End Function

    ''' <summary>
    ''' Disconnects; the release task aInvokeId finishes when the frame confirms the disconnect.
    ''' Returns False when the disconnect request cannot be sent.
    ''' </summary>
    Public Function ShutdownCommunication(ByVal aInvokeId As String) As Boolean
        ' The task is registered before the state check so that TaskHasFinished below finds it and
        ' can fire the list's done delegate.
        m_RTContext.FDTContainer.ReleaseCommTasks.AddTask(aInvokeId)
        m_strShutdownInvokeId = aInvokeId
        If m_CommState = RTCommunicatorCommState.csOffline Then
            ' Already offline: the release task finishes at once, so the done delegate of
            ' ReleaseCommTasks may run inside this call.
            m_RTContext.FDTContainer.ReleaseCommTasks.TaskHasFinished(aInvokeId, True)
            Return True
        End If
        ' Every current and waiting job is reported failed (Done with False) synchronously, before
        ' the disconnect request leaves.
        FailJobs()
        Dim packet As CRTCommPacket = m_Protocol.CreatePacket()
        packet.CommunicationReference = m_strCommRef
        packet.SystemTag = m_RTContext.SystemTag
        SetCommState(RTCommunicatorCommState.csDisconnecting)
        ChangeFdtState(CRTDtmInterface.RTDtmFdtState.dfsGoingOffline, Nothing)
        ' The frame confirms through OnDisconnectResponse with this same invoke id, which finishes
        ' the release task.
        Return m_FdtCommunication.DisconnectRequest(aInvokeId, packet.CreateXML(m_RTContext, RTCommSchemaType.RTComm_Disconnect))
    End Function

    ''' <summary>
    ''' Aborts the connection at once and fails every waiting transaction.
    ''' </summary>
    Public Sub AbortCommunication()
        ' During csConnecting the reference is still empty, so only the local state is reset and
        ' the jobs fail.
        If m_FdtCommunication IsNot Nothing AndAlso m_strCommRef <> "" Then
            m_FdtCommunication.Abort(m_strCommRef)
        End If
        GoOffline(Nothing)
    End Sub

    ''' <summary>
    ''' Drops the waiting jobs with the invoke ids; they are not sent and not reported. A running
    ''' job runs on.
    ''' </summary>
    Public Sub CancelJobs(ByVal aInvokeIds As ICollection(Of String))
        SyncLock m_Jobs
            ' Rebuilds the queue without the cancelled ids and keeps the order of the rest.
            ' Example: queue A, B, C with aInvokeIds {B} becomes A, C. m_CurrentJob is never
            ' touched.
            Dim kept As CRTCommJob() = m_Jobs.Where(Function(job As CRTCommJob) Not aInvokeIds.Contains(job.InvokeId)).ToArray()
            m_Jobs.Clear()
            Array.ForEach(kept, AddressOf m_Jobs.Enqueue)
        End SyncLock
    End Sub

#Region "Frame responses (called by name through the DTM's call queue)"

    Public Sub OnConnectResponse(ByVal InvokeId As String, ByVal Response As String)
        ' Drops stale answers. The id must be the last connect request's, and the state must still
        ' be csConnecting, so a connect answer arriving after an abort is ignored.
        If InvokeId <> m_strRequestInvokeId OrElse m_CommState <> RTCommunicatorCommState.csConnecting Then Return
        Dim packet As CRTCommPacket = ReadResponse(Response)
        If packet Is Nothing Then
            ' An unreadable answer goes offline without error information. GoOffline then fails
            ' every job.
            GoOffline(Nothing)
            Return
        End If
        If packet.SchemaCommType = RTCommSchemaType.RTComm_Error Then
            ' The error packet's ErrorInfo reaches the FDT state-change delegate as the state
            ' parameter of dfsCommunicationSet.
            GoOffline(packet.ErrorInfo)
            Return
        End If
        ' Stored before SendTransaction so the first transaction packet already carries the
        ' reference.
        m_strCommRef = packet.CommunicationReference
        SetCommState(RTCommunicatorCommState.csOnline)
        ChangeFdtState(CRTDtmInterface.RTDtmFdtState.dfsOnline, Nothing)
        ' Sends the current job's first transaction, or finishes it with success if its list is
        ' empty.
        SendTransaction()
    End Sub

    Public Sub OnConnectResponse2(ByVal InvokeId As String, ByVal ParentInformation As String, ByVal Response As String)
        ' ParentInformation is not used; the answer is handled exactly like OnConnectResponse.
        OnConnectResponse(InvokeId, Response)
    End Sub

    Public Sub OnDisconnectResponse(ByVal InvokeId As String, ByVal Response As String)
        ' Only the invoke id is checked, not the current state.
        If InvokeId <> m_strShutdownInvokeId Then Return
        m_strCommRef = ""
        SetCommState(RTCommunicatorCommState.csOffline)
        ChangeFdtState(CRTDtmInterface.RTDtmFdtState.dfsCommunicationSet, Nothing)
        m_RTContext.FDTContainer.ReleaseCommTasks.TaskHasFinished(InvokeId, True)
    End Sub

    Public Sub OnTransactionResponse(ByVal InvokeId As String, ByVal Response As String)
        ' Answers with an outdated id, or arriving after FailJobs cleared the job, are dropped.
        If InvokeId <> m_strRequestInvokeId OrElse m_CurrentJob Is Nothing Then Return
        Dim packet As CRTCommPacket = ReadResponse(Response)
        m_LastResponse = packet
        ' An error answer resends the same transaction (Index unchanged, new invoke id) while
        ' retries remain. Example with BusyRetryCount 2: the first and second errors are resent,
        ' the third fails the job, so three requests are sent in total. An unreadable answer is
        ' never retried.
        If packet IsNot Nothing AndAlso packet.SchemaCommType = RTCommSchemaType.RTComm_Error AndAlso m_nRetries < m_Protocol.BusyRetryCount Then
            m_nRetries += 1
            SendTransaction()
            Return
        End If
        If packet Is Nothing OrElse packet.SchemaCommType = RTCommSchemaType.RTComm_Error OrElse _
           Not m_CurrentJob.Transactions(m_CurrentJob.Index).ProcessResponse(packet) Then
            FinishJob(False)
            Return
        End If
        ' Moving to the next transaction. SendTransaction reports success once Index reaches the
        ' list count.
        m_CurrentJob.Index += 1
        m_nRetries = 0
        SendTransaction()
    End Sub

    Public Sub OnAbort(ByVal CommunicationReference As String)
        ' Only an abort for the current reference takes the communicator offline.
        If CommunicationReference <> m_strCommRef Then Return
        GoOffline(Nothing)
    End Sub

#End Region

    ''' <summary>
    ''' Callers treat Nothing (ReadXML failed) the same as a failed answer.
    ''' </summary>
    Private Function ReadResponse(ByVal aResponse As String) As CRTCommPacket
        Dim packet As CRTCommPacket = m_Protocol.CreatePacket()
        If packet.ReadXML(aResponse, m_RTContext) Then
            Return packet
        End If
        Return Nothing
    End Function

    Private Sub StartNextJob()
        SyncLock m_Jobs
            ' At most one job runs at a time. The check and the dequeue share one lock so two
            ' callers cannot both start a job.
            If m_CurrentJob IsNot Nothing OrElse m_Jobs.Count = 0 Then Return
            m_CurrentJob = m_Jobs.Dequeue()
        End SyncLock
        m_nRetries = 0
        Select Case m_CommState
            Case RTCommunicatorCommState.csOnline
                SendTransaction()
            Case RTCommunicatorCommState.csOffline
                ' From offline the job first connects; its first transaction goes out from
                ' OnConnectResponse.
                Connect()
        End Select
    End Sub

    Private Sub Connect()
        m_Protocol = m_RTContext.DataModel.CreateCommProtocol()
        ' When the data model gives no protocol the job fails. FinishJob then starts the next job,
        ' which calls Connect again, so all waiting jobs fail one after another in nested calls.
        If m_Protocol Is Nothing Then
            FinishJob(False)
            Return
        End If
        Dim packet As CRTCommPacket = m_Protocol.CreatePacket()
        packet.SystemTag = m_RTContext.SystemTag
        ' A fresh id so that OnConnectResponse can tell this connect's answer from stale ones.
        m_strRequestInvokeId = CRTContext.CreateInvokeId()
        SetCommState(RTCommunicatorCommState.csConnecting)
        ChangeFdtState(CRTDtmInterface.RTDtmFdtState.dfsGoingOnline, Nothing)
        ' The DtmInterface object is handed to the frame as the receiver of its communication
        ' events.
        Dim callback As Jigfdt.Fdt100.IFdtCommunicationEvents = m_RTContext.DtmInterface
        If Not m_FdtCommunication.ConnectRequest(callback, m_strRequestInvokeId, m_Protocol.ProtocolId, packet.CreateXML(m_RTContext, RTCommSchemaType.RTComm_Connect)) Then
            ' A refused request goes offline, which fails the current and all waiting jobs.
            GoOffline(Nothing)
        End If
    End Sub

    Private Sub SendTransaction()
        Dim job As CRTCommJob = m_CurrentJob
        If job Is Nothing Then Return
        ' An empty transaction list succeeds without any request being sent.
        If job.Index >= job.Transactions.Count Then
            FinishJob(True)
            Return
        End If
        Dim packet As CRTCommPacket = job.Transactions(job.Index).CreateRequest(m_Protocol)
        packet.CommunicationReference = m_strCommRef
        packet.SystemTag = m_RTContext.SystemTag
        ' A new id for every request, retries included, so only the answer to the latest send is
        ' processed.
        m_strRequestInvokeId = CRTContext.CreateInvokeId()
        If Not m_FdtCommunication.TransactionRequest(m_strRequestInvokeId, packet.CreateXML(m_RTContext, packet.SchemaCommType)) Then
            FinishJob(False)
        End If
    End Sub

    ''' <summary>
    ''' The current job is cleared under the lock before Done runs outside it. A Done callback can
    ''' therefore queue new transactions, which StartNextJob then picks up.
    ''' </summary>
    Private Sub FinishJob(ByVal abSuccess As Boolean)
        Dim job As CRTCommJob
        SyncLock m_Jobs
            job = m_CurrentJob
            m_CurrentJob = Nothing
        End SyncLock
        If job IsNot Nothing Then job.Done(job.InvokeId, abSuccess)
        StartNextJob()
    End Sub

    ''' <summary>
    ''' The current job is reported first, then the waiting ones in queue order. All are removed
    ''' under the lock before any Done runs, and no next job is started here.
    ''' </summary>
    Private Sub FailJobs()
        Dim jobs As New List(Of CRTCommJob)
        SyncLock m_Jobs
            If m_CurrentJob IsNot Nothing Then jobs.Add(m_CurrentJob)
            jobs.AddRange(m_Jobs)
            m_Jobs.Clear()
            m_CurrentJob = Nothing
        End SyncLock
        For Each job As CRTCommJob In jobs
            job.Done(job.InvokeId, False)
        Next
    End Sub

    ''' <summary>
    ''' The state is set to offline before the jobs fail, so a Done callback already sees csOffline.
    ''' </summary>
    Private Sub GoOffline(ByVal aErrorInfo As CRTCommPacket.RTFdtCommErrorInfo)
        m_strCommRef = ""
        SetCommState(RTCommunicatorCommState.csOffline)
        ChangeFdtState(CRTDtmInterface.RTDtmFdtState.dfsCommunicationSet, aErrorInfo)
        FailJobs()
    End Sub

    Private Sub SetCommState(ByVal aNewState As RTCommunicatorCommState)
        Dim oldState As RTCommunicatorCommState = m_CommState
        m_CommState = aNewState
        ' Notifies only on a real change and passes both the new and the previous state.
        If oldState <> aNewState AndAlso m_CommStateChangeDelegate IsNot Nothing Then
            m_CommStateChangeDelegate(aNewState, oldState)
        End If
    End Sub

    Private Sub ChangeFdtState(ByVal aNewState As CRTDtmInterface.RTDtmFdtState, ByVal aStateParameter As Object)
        ' Unlike SetCommState, it forwards every call even when the FDT state is unchanged.
        If m_FdtStateChangeDelegate IsNot Nothing Then
            m_FdtStateChangeDelegate(aNewState, aStateParameter)
        End If
    End Sub

End Class
