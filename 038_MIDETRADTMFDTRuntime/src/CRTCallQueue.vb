Option Strict On
Option Explicit On

Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs calls one after the other outside the frame call that queued them. While a frame call
''' holds the lock (LockQueue), queued calls wait.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTCallQueue
    Implements IDisposable

    Private Class CRTCall
        Public Target As Object
        Public Method As MethodBase
        Public Arguments As Object()
    End Class

    Private m_Calls As New Queue(Of CRTCall)
    Private m_Sync As New Object
    Private m_nLocks As Integer = 0
    Private m_LockOwner As Thread = Nothing
    Private m_bDisposed As Boolean = False
    Private m_bOwnThread As Boolean

    ''' <summary>
    ''' abOwnThread: the calls run on a worker thread of the queue; otherwise they run on the
    ''' thread that queues them or that releases the last lock.
    ''' </summary>
    Public Sub New(ByVal abOwnThread As Boolean)
        m_bOwnThread = abOwnThread
        If abOwnThread Then
            Dim worker As New Thread(AddressOf Run)
            worker.IsBackground = True
            worker.Name = "CRTCallQueue"
            worker.Start()
        End If
    End Sub

    ''' <summary>
    ''' Queues a call of the public method aMethodName of aTarget.
    ''' </summary>
    Public Sub QueueCall(ByVal aTarget As Object, ByVal aMethodName As String, ByVal ParamArray aArguments() As Object)
        QueueCall(aTarget, aTarget.GetType().GetMethod(aMethodName), aArguments)
    End Sub

    Public Sub QueueCall(ByVal aTarget As Object, ByVal aMethod As MethodBase, ByVal ParamArray aArguments() As Object)
        If aMethod Is Nothing Then
            Throw New MissingMethodException(aTarget.GetType().FullName, "queued method")
        End If
        Dim args(aMethod.GetParameters().Length - 1) As Object
        For i As Integer = 0 To args.Length - 1
            If i < aArguments.Length Then
                args(i) = aArguments(i)
            Else
                args(i) = aMethod.GetParameters()(i).DefaultValue
            End If
        Next
        SyncLock m_Sync
            If m_bDisposed Then Return
            m_Calls.Enqueue(New CRTCall With {.Target = aTarget, .Method = aMethod, .Arguments = args})
            Monitor.PulseAll(m_Sync)
        End SyncLock
        If Not m_bOwnThread Then RunPending()
    End Sub

    ''' <summary>
    ''' Posts a call of the public method aMethodName: it runs after the current call.
    ''' </summary>
    Public Sub AsyncInvoke(ByVal aTarget As Object, ByVal aMethodName As String, ByVal ParamArray aArguments() As Object)
        QueueCall(aTarget, aMethodName, aArguments)
    End Sub

    ''' <summary>
    ''' Holds the queued calls back until the matching UnlockQueue. The thread that holds the
    ''' lock may lock again.
    ''' </summary>
    Public Sub LockQueue()
        SyncLock m_Sync
            While m_nLocks > 0 AndAlso m_LockOwner IsNot Thread.CurrentThread
                Monitor.Wait(m_Sync)
            End While
            m_nLocks += 1
            m_LockOwner = Thread.CurrentThread
        End SyncLock
    End Sub

    Public Sub UnlockQueue()
        SyncLock m_Sync
            If m_nLocks = 0 OrElse m_LockOwner IsNot Thread.CurrentThread Then
                Throw New SynchronizationLockException("Call queue is not locked by this thread")
            End If
            m_nLocks -= 1
            If m_nLocks = 0 Then m_LockOwner = Nothing
            Monitor.PulseAll(m_Sync)
        End SyncLock
        If Not m_bOwnThread Then RunPending()
    End Sub

    ''' <summary>
    ''' Drops every call that has not started yet.
    ''' </summary>
    Public Sub Clear()
        SyncLock m_Sync
            m_Calls.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Ends the queue: queued calls are dropped and no call is taken any more.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        SyncLock m_Sync
            m_bDisposed = True
            m_Calls.Clear()
            Monitor.PulseAll(m_Sync)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns the next call once the queue is unlocked, or Nothing when there is none (or,
    ''' with abWait, when the queue is disposed).
    ''' </summary>
    Private Function TakeCall(ByVal abWait As Boolean) As CRTCall
        SyncLock m_Sync
            While Not m_bDisposed
                If m_Calls.Count > 0 AndAlso (m_nLocks = 0 OrElse m_LockOwner Is Thread.CurrentThread) Then
                    m_nLocks += 1
                    m_LockOwner = Thread.CurrentThread
                    Return m_Calls.Dequeue()
                End If
                If Not abWait Then Return Nothing
                Monitor.Wait(m_Sync)
            End While
            Return Nothing
        End SyncLock
    End Function

    Private Sub Execute(ByVal aCall As CRTCall)
        Try
            aCall.Method.Invoke(aCall.Target, aCall.Arguments)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            SyncLock m_Sync
                m_nLocks -= 1
                If m_nLocks = 0 Then m_LockOwner = Nothing
                Monitor.PulseAll(m_Sync)
            End SyncLock
        End Try
    End Sub

    Private Sub Run()
        Dim nextCall As CRTCall = TakeCall(True)
        While nextCall IsNot Nothing
            Execute(nextCall)
            nextCall = TakeCall(True)
        End While
    End Sub

    Private Sub RunPending()
        SyncLock m_Sync
            If m_nLocks > 0 Then Return
        End SyncLock
        Dim nextCall As CRTCall = TakeCall(False)
        While nextCall IsNot Nothing
            Execute(nextCall)
            nextCall = TakeCall(False)
        End While
    End Sub

End Class

''' <summary>
''' A list of pending tasks, keyed by id. When the last task has finished, the registered done
''' delegate runs once.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTTaskList

    Public Delegate Sub DTasksDone(ByVal bSuccess As Boolean)

    Private m_Tasks As New List(Of String)
    Private m_TasksDoneDelegate As DTasksDone = Nothing
    Private m_bSuccess As Boolean = True

    Public Property TasksDoneDelegate() As DTasksDone
        Get
            Return m_TasksDoneDelegate
        End Get
        Set(ByVal value As DTasksDone)
            m_TasksDoneDelegate = value
        End Set
    End Property

    Public ReadOnly Property IsPending() As Boolean
        Get
            SyncLock m_Tasks
                Return m_Tasks.Count > 0
            End SyncLock
        End Get
    End Property

    Public Sub AddTask(ByVal aTaskId As String)
        SyncLock m_Tasks
            m_Tasks.Add(aTaskId)
        End SyncLock
    End Sub

    Public Sub RemoveTask(ByVal aTaskId As String)
        SyncLock m_Tasks
            m_Tasks.Remove(aTaskId)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Removes every task and the done delegate.
    ''' </summary>
    Public Sub Clear()
        SyncLock m_Tasks
            m_Tasks.Clear()
            m_TasksDoneDelegate = Nothing
            m_bSuccess = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' Marks the task as finished. A task that is not in the list is ignored.
    ''' </summary>
    Public Sub TaskHasFinished(ByVal aTaskId As String, ByVal abSuccess As Boolean)
        Dim doneDelegate As DTasksDone = Nothing
        Dim bSuccess As Boolean
        SyncLock m_Tasks
            If Not m_Tasks.Remove(aTaskId) Then Return
            m_bSuccess = m_bSuccess AndAlso abSuccess
            bSuccess = m_bSuccess
            If m_Tasks.Count = 0 AndAlso m_TasksDoneDelegate IsNot Nothing Then
                doneDelegate = m_TasksDoneDelegate
                m_TasksDoneDelegate = Nothing
                m_bSuccess = True
            End If
        End SyncLock
        If doneDelegate IsNot Nothing Then doneDelegate(bSuccess)
    End Sub

End Class
