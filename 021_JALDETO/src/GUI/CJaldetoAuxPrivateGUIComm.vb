Imports MIDETRA.DTM.PrivateFunctions

Namespace GUI
    ''' <summary>
    ''' A private-function screen that reads and writes its arguments in the device through the
    ''' environment's ICommunication (Nothing while the DTM is offline). Each argument is
    ''' transferred under its CommunicationItem; a read sets the argument's Value. A failed item
    ''' raises CommTransactionsFinishedWithError; once no transferred item is outstanding,
    ''' CommTransactionsFinished is raised, also after failures. Unless ShowErrorDlg is cleared,
    ''' a failed request is also shown to the user, once. The answers are handled on the thread
    ''' that sends the requests (the screen's), also before the screen has a window.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Class CJaldetoAuxPrivateGUIComm
        Inherits CJaldetoAuxPrivateGUI

        Public Event CommTransactionsFinished()
        Public Event CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs)

        Private m_Communication As ICommunication
        Private m_ShowErrorDlg As Boolean = True
        ''' <summary>
        ''' The arguments waiting for their item's answer, by item.
        ''' </summary>
        Private m_PendingReads As New Dictionary(Of String, List(Of IFunctionArgument))
        Private m_PendingWrites As New Dictionary(Of String, List(Of IFunctionArgument))
        ''' <summary>
        ''' The items of the request that sent each item last.
        ''' </summary>
        Private m_Requests As New Dictionary(Of String, String())
        ''' <summary>
        ''' The answers that wait for the screen's thread, and whether one is being handled there.
        ''' </summary>
        Private m_Answers As New Queue(Of Action)
        Private m_HandlingAnswers As Boolean = False

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.New(a_args, a_env)
            SetCommunication(a_env.Communication)
        End Sub

        Public ReadOnly Property ICommunication() As ICommunication
            Get
                Return m_Communication
            End Get
        End Property

        Public Property ShowErrorDlg() As Boolean
            Get
                Return m_ShowErrorDlg
            End Get
            Set(ByVal Value As Boolean)
                m_ShowErrorDlg = Value
            End Set
        End Property

        Public Overrides Sub UpdateDataToExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            SetCommunication(a_env.Communication)
            MyBase.UpdateDataToExternalControl(a_parameters, a_env)
        End Sub

        Public Overrides Function Close() As Boolean
            SetCommunication(Nothing)
            Return MyBase.Close()
        End Function

        Private Sub SetCommunication(ByVal a_Communication As ICommunication)
            If a_Communication Is m_Communication Then Return
            If Not m_Communication Is Nothing Then
                RemoveHandler m_Communication.ReadAsyncEvent, AddressOf ICommunication_ReadAsyncEvent
                RemoveHandler m_Communication.WriteAsyncEvent, AddressOf ICommunication_WriteAsyncEvent
                RemoveHandler m_Communication.ErrorAsyncEvent, AddressOf ICommunication_ErrorAsyncEvent
            End If
            m_Communication = a_Communication
            m_PendingReads.Clear()
            m_PendingWrites.Clear()
            m_Requests.Clear()
            If Not m_Communication Is Nothing Then
                AddHandler m_Communication.ReadAsyncEvent, AddressOf ICommunication_ReadAsyncEvent
                AddHandler m_Communication.WriteAsyncEvent, AddressOf ICommunication_WriteAsyncEvent
                AddHandler m_Communication.ErrorAsyncEvent, AddressOf ICommunication_ErrorAsyncEvent
            End If
        End Sub

        ''' <summary>
        ''' Reads the arguments' values from the device.
        ''' </summary>
        Public Sub ReadFromDevice(ByVal ParamArray a_args() As IFunctionArgument)
            Dim items As String() = AddPending(m_PendingReads, a_args)
            If items Is Nothing Then Return
            m_Communication.readAsyncGroup(items)
        End Sub

        ''' <summary>
        ''' Writes the arguments' values to the device.
        ''' </summary>
        Public Sub WriteToDevice(ByVal ParamArray a_args() As IFunctionArgument)
            Dim items As String() = AddPending(m_PendingWrites, a_args)
            If items Is Nothing Then Return
            Dim values(items.Length - 1) As String
            For i As Integer = 0 To items.Length - 1
                values(i) = m_PendingWrites(items(i))(0).Value
            Next
            m_Communication.writeAsyncGroup(items, values)
        End Sub

        ''' <summary>
        ''' Enters the arguments as waiting and opens the connection. Returns the items to send
        ''' (each once; also one that waits for an earlier request, which the screen may have
        ''' aborted), or Nothing when there is nothing to send: offline, or no argument with an
        ''' item, in which case the transactions are finished at once if none is outstanding.
        ''' </summary>
        Private Function AddPending(ByVal a_Pending As Dictionary(Of String, List(Of IFunctionArgument)), ByVal a_args() As IFunctionArgument) As String()
            If m_Communication Is Nothing Then Return Nothing
            Dim items As New List(Of String)
            For Each arg As IFunctionArgument In a_args
                If arg Is Nothing OrElse String.IsNullOrEmpty(arg.CommunicationItem) Then Continue For
                If Not a_Pending.ContainsKey(arg.CommunicationItem) Then a_Pending.Add(arg.CommunicationItem, New List(Of IFunctionArgument))
                If Not items.Contains(arg.CommunicationItem) Then items.Add(arg.CommunicationItem)
                a_Pending(arg.CommunicationItem).Add(arg)
            Next
            If items.Count = 0 Then
                CheckTransactionsFinished()
                Return Nothing
            End If
            If Not IsHandleCreated Then CreateHandle()
            Dim request As String() = items.ToArray()
            For Each item As String In request
                m_Requests(item) = request
            Next
            m_Communication.openConnection(TValidateType.DefaultValidation)
            Return request
        End Function

        ''' <summary>
        ''' Hands an answer that comes on another thread to the screen's thread. The answers are
        ''' handled there in their order, one after the other: none while another one is handled
        ''' (e.g. while it shows a message), and the communication's thread never waits for them.
        ''' </summary>
        Private Sub HandOver(ByVal a_Answer As Action)
            SyncLock m_Answers
                m_Answers.Enqueue(a_Answer)
            End SyncLock
            BeginInvoke(New MethodInvoker(AddressOf HandleAnswers))
        End Sub

        Private Sub HandleAnswers()
            If m_HandlingAnswers Then Return
            m_HandlingAnswers = True
            Try
                Do
                    Dim answer As Action
                    SyncLock m_Answers
                        If m_Answers.Count = 0 Then Exit Do
                        answer = m_Answers.Dequeue()
                    End SyncLock
                    answer()
                Loop
            Finally
                m_HandlingAnswers = False
            End Try
        End Sub

        Private Sub CheckTransactionsFinished()
            If m_PendingReads.Count = 0 AndAlso m_PendingWrites.Count = 0 Then
                RaiseEvent CommTransactionsFinished()
            End If
        End Sub

        Protected Overridable Sub ICommunication_ReadAsyncEvent(ByVal a_args As IReadItemEventArgs)
            If InvokeRequired Then
                HandOver(Sub() ICommunication_ReadAsyncEvent(a_args))
                Return
            End If
            Dim args As List(Of IFunctionArgument) = Nothing
            If Not m_PendingReads.TryGetValue(a_args.Item, args) Then Return
            m_PendingReads.Remove(a_args.Item)
            For Each arg As IFunctionArgument In args
                arg.Value = a_args.Value
            Next
            CheckTransactionsFinished()
        End Sub

        Protected Overridable Sub ICommunication_WriteAsyncEvent(ByVal a_args As ICommunicationItemEventArgs)
            If InvokeRequired Then
                HandOver(Sub() ICommunication_WriteAsyncEvent(a_args))
                Return
            End If
            If Not m_PendingWrites.Remove(a_args.Item) Then Return
            CheckTransactionsFinished()
        End Sub

        Protected Overridable Sub ICommunication_ErrorAsyncEvent(ByVal a_args As ICommunicationItemEventArgs)
            If InvokeRequired Then
                HandOver(Sub() ICommunication_ErrorAsyncEvent(a_args))
                Return
            End If
            If Not m_PendingReads.Remove(a_args.Item) AndAlso Not m_PendingWrites.Remove(a_args.Item) Then Return
            Dim request As String() = Nothing
            If m_Requests.TryGetValue(a_args.Item, request) AndAlso m_ShowErrorDlg Then
                Array.ForEach(request, Sub(item As String) m_Requests.Remove(item))
                AppEnvironment.ShowMessage("Error reading/writing " & String.Join(", ", request) & ControlChars.NewLine & _
                                           "Error Message: " & a_args.ResponseCodeText, "Communication Error", _
                                           MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            End If
            RaiseEvent CommTransactionsFinishedWithError(a_args)
            CheckTransactionsFinished()
        End Sub
    End Class
End Namespace
