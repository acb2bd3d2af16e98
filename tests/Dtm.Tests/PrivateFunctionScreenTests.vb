Imports Xunit
Imports JALDETO.GUI

Public Class PrivateFunctionScreenTests

    ''' <summary>
    ''' A private-function screen as the function libraries derive them.
    ''' </summary>
    Private Class TestScreen
        Inherits CJaldetoAuxPrivateGUIComm

        ''' <summary>
        ''' Counts the CommTransactionsFinished raisings; a group of transactions should raise it
        ''' once.
        ''' </summary>
        Public Finished As Integer
        Public ReadOnly Errors As New List(Of ICommunicationItemEventArgs)

        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.New(a_args, a_env)
        End Sub

        Private Sub OnFinished() Handles Me.CommTransactionsFinished
            Finished += 1
        End Sub

        Private Sub OnError(ByVal a_args As ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
            Errors.Add(a_args)
        End Sub
    End Class

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the store, Failing and Hold start fresh in
    ''' every test.
    ''' </summary>
    Private m_Device As New TestCommunication
    Private m_Env As New TestEnvironment With {.Communication = m_Device}
    Private m_Value As New TestArgument("0", "PV")
    Private m_Unit As New TestArgument("0", "PV_UNIT")
    Private m_Tag As New TestArgument("TT-1", "TAG")

    Public Sub New()
        ' The values that reads answer; TAG has no entry until it is written.
        m_Device.Store("PV") = "1.5"
        m_Device.Store("PV_UNIT") = "7"
    End Sub

    <Fact>
    Public Sub ReadsAndWritesItsArgumentsInTheDevice()
        Dim screen As New TestScreen({m_Value, m_Unit, m_Tag}, m_Env)
        ' Two arguments read in one call finish as one group, raising Finished once.
        screen.ReadFromDevice(screen.FunctionArguments(0), screen.FunctionArguments(1))
        Assert.Equal({"1.5", "7"}, {m_Value.Value, m_Unit.Value})
        Assert.Equal(1, screen.Finished)

        ' The write goes to the argument's communication item, TAG.
        screen.WriteToDevice(m_Tag)
        Assert.Equal("TT-1", m_Device.Store("TAG"))
        Assert.Equal(2, screen.Finished)
    End Sub

    <Fact>
    Public Sub AFailedItemIsReportedAndTheOthersStillFinish()
        ' Reading PV now fails with response code 9.
        m_Device.Failing("PV") = 9
        Dim screen As New TestScreen({m_Value, m_Unit}, m_Env)
        screen.ReadFromDevice(m_Value, m_Unit)
        Assert.Equal(CByte(9), screen.Errors.Single().ResponseCode(0))
        ' The failed PV keeps its old value "0", while PV_UNIT is still read and the group still
        ' finishes once.
        Assert.Equal({"0", "7"}, {m_Value.Value, m_Unit.Value})
        Assert.Equal(1, screen.Finished)
        ' With the error dialog on, the failure is reported as one message through the
        ' environment.
        Assert.Single(m_Env.Messages)

        ' With the error dialog off, the repeated failure adds no message.
        screen.ShowErrorDlg = False
        screen.ReadFromDevice(m_Value)
        Assert.Single(m_Env.Messages)
    End Sub

    <Fact>
    Public Sub TransactionsStartedBeforeOthersAnsweredFinishOnce()
        ' While Hold is set, the device queues the requests, so the read and the write stay open
        ' together.
        m_Device.Hold = True
        Dim screen As New TestScreen({m_Value, m_Tag}, m_Env)
        screen.ReadFromDevice(m_Value)
        screen.WriteToDevice(m_Tag)
        Assert.Equal(0, screen.Finished)
        ' Release answers both; the two transactions finish as one group.
        m_Device.Release()
        Assert.Equal(1, screen.Finished)
        Assert.Equal("1.5", m_Value.Value)
    End Sub

    <Fact>
    Public Sub OfflineNothingIsTransferred()
        ' An environment with no communication leaves the screen offline: a read starts nothing
        ' and never finishes.
        Dim screen As New TestScreen({m_Value}, New TestEnvironment)
        Assert.Null(screen.ICommunication)
        screen.ReadFromDevice(m_Value)
        Assert.Equal(0, screen.Finished)

        ' Passing an environment that has communication makes the next read reach the device.
        screen.UpdateDataToExternalControl({m_Value}, m_Env)
        screen.ReadFromDevice(m_Value)
        Assert.Equal(1, screen.Finished)
    End Sub
End Class
