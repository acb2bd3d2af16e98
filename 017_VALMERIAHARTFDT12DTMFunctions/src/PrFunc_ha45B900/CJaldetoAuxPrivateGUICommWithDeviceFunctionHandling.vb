Imports JALDETO.DTM.PrFunc
Imports JALDETO.GUI
Imports System.Windows.Forms

Namespace PrFunc_ha45B900

    <CLSCompliant(False)> Public Class CJaldetoAuxPrivateGUICommWithDeviceFunctionHandling
        Inherits CJaldetoAuxPrivateGUIComm

        ''' <summary>
        ''' Holds references to the six argument objects of the current request. Writes through
        ''' these fields change the caller's objects.
        ''' </summary>
        Private Structure CommunicationHeader
            Public functionScope As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
            Public functionChannel As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
            Public functionCode As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
            Public functionStep As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
            Public functionState As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
            Public functionTime As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        End Structure

        ''' <summary>
        ''' Create runs 1 read, then 2 write, then 3 read, repeated while waiting. Abort runs 4
        ''' read, repeated while waiting, then 5, then 6 write, then 7 read, repeated while waiting.
        ''' DoNothing means idle, and only then are new requests accepted.
        ''' </summary>
        Private Enum MyStateMachine
            DoNothing = 0
            CreateCommunication_CheckFunctionRunning = 1
            CreateCommunication_TerminatingRunningFunction = 2
            CreateCommunication_WaitingForFunctionTermination = 3
            AbortCommunication_WaitingForFunctionTermination = 4
            AbortCommunication_ResettingFunctionStep = 5
            AbortCommunication_PerformingResetFunctionStep = 6
            AbortCommunication_WaitingForResetFunctionStep = 7
        End Enum

        ''' <summary>
        ''' Status 0 means no function was running and 1 means a running function was ended. Status
        ''' 2 means the user chose not to end it. Status 3 means it did not end in time, the device
        ''' reported another state, or a transaction failed. This event is also raised with 3 from
        ''' the abort path.
        ''' </summary>
        Public Event DeviceControlCommunicationEstablished(ByVal status As Integer)
        ''' <summary>
        ''' Raised only with 0, when the abort sequence completes. Timeouts and transaction errors
        ''' of that sequence arrive as DeviceControlCommunicationEstablished(3).
        ''' </summary>
        Public Event DeviceControlCommunicationAbortd(ByVal status As Integer)
        Private stillRunningFunctionWarningText As String
        Private m_MyStateMachineStatus As MyStateMachine
        Private m_CommunicationHeader As CommunicationHeader
        Private m_StepsWaitedForFunctionTermination As Integer
        ''' <summary>
        ''' Together with the counter starting at -1, this allows five re-reads after waits before
        ''' status 3.
        ''' </summary>
        Private Const MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION As Integer = 4
        Private m_privateDialogsAllowed As Boolean

        ''' <summary>
        ''' Standard constructor, should not be used
        ''' </summary>
        Public Sub New()
            MyBase.New()
            InitializeComponent()
            ' This constructor does not call SetPrivateDialogBehaviour, so private dialogs stay
            ' off and a running function is always ended without asking.
            m_MyStateMachineStatus = MyStateMachine.DoNothing

        End Sub

        ''' <summary>
        ''' New constructor
        ''' </summary>
        ''' <param name="a_args"></param>
        ''' <param name="a_env"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
            MyBase.New(a_args, a_env)
            InitializeComponent()
            m_MyStateMachineStatus = MyStateMachine.DoNothing
            m_privateDialogsAllowed = False

            ' The flag is read once here; later changes to PrivateDialogEnabled are not picked up.
            SetPrivateDialogBehaviour()

        End Sub

        ''' <summary>
        ''' Checks if a privateDialog is allowed to be shown.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SetPrivateDialogBehaviour()
            'The private dialog is only allowed to be shown if 
            'neiterh offline devices nor any other message box is shown.
            If AppEnvironment.PrivateDialogEnabled = True Then
                m_privateDialogsAllowed = True
            Else
                m_privateDialogsAllowed = False
            End If
        End Sub

        ''' <summary>
        ''' Sets the language for the current Control
        ''' </summary>
        ''' <param name="a_strLanguage"></param>
        ''' <remarks>Is overwritten in all derived classes in order to set individual strings 
        ''' of the derived class.</remarks>
        Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
            MyBase.SetLanguage(a_strLanguage)
            ' The prompt text is loaded only here, so SetLanguage must run before a check step can
            ' show the question.
            stillRunningFunctionWarningText = Translator.GetEntry("TXT_USER_INTERACTION_ABORT_FUNCTION")

        End Sub


#Region "High level functions for device control creation and termination"

        ''' <summary>
        ''' Resets the state machine of the GUI
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ResetStateMashine()
            m_MyStateMachineStatus = MyStateMachine.DoNothing

        End Sub

        ''' <summary>
        ''' This function enterns the state machine leading to the 
        ''' goal, that the PlantViewer is alowed to start reading values.
        ''' </summary>
        ''' <param name="functionScope"></param>
        ''' <param name="functionChannel"></param>
        ''' <param name="functionCode"></param>
        ''' <param name="functionStep"></param>
        ''' <param name="functionState"></param>
        ''' <param name="functionTime"></param>
        ''' <remarks></remarks>
        Public Sub CreateDeviceControlCommunication(ByVal functionScope As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal functionChannel As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal functionCode As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal functionStep As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal functionState As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal functionTime As MIDETRA.DTM.PrivateFunctions.IFunctionArgument)
            Dim readArgList(5) As MIDETRA.DTM.PrivateFunctions.IFunctionArgument

            ' A request made while another sequence is in progress is dropped without any event.
            If m_MyStateMachineStatus = MyStateMachine.DoNothing Then
                'Reset Step counter
                m_StepsWaitedForFunctionTermination = -1

                'Get communication values and store them locally
                m_CommunicationHeader.functionScope = functionScope
                m_CommunicationHeader.functionChannel = functionChannel
                m_CommunicationHeader.functionCode = functionCode
                m_CommunicationHeader.functionStep = functionStep
                m_CommunicationHeader.functionState = functionState
                m_CommunicationHeader.functionTime = functionTime

                'Build device control communication header
                readArgList(0) = m_CommunicationHeader.functionScope
                readArgList(1) = m_CommunicationHeader.functionChannel
                readArgList(2) = m_CommunicationHeader.functionCode
                readArgList(3) = m_CommunicationHeader.functionStep
                readArgList(4) = m_CommunicationHeader.functionState
                readArgList(5) = m_CommunicationHeader.functionTime

                'Check if some other funtion is running
                m_MyStateMachineStatus = MyStateMachine.CreateCommunication_CheckFunctionRunning
                ' The list holds the same argument objects as m_CommunicationHeader and the
                ' caller, so the completion steps inspect these objects. The state is set first so
                ' that the completion is routed to the check step even if it is raised during the
                ' call.
                ReadFromDevice(readArgList)

            End If

        End Sub

        ''' <summary>
        ''' This funciton gets called by the system and checks, if a 
        ''' funtion is already running.
        ''' </summary>
        ''' <remarks>If so, the user gets the oportunity to terminate 
        ''' this function. Otherwise, a new function is started.</remarks>
        Private Sub CreateCommunication_CheckIfFunctionRunning()
            ' The header already holds the values this class writes to end a function (251, 251,
            ' 251, 250), and the state is 0. Nothing is running, so status 0 is raised without any
            ' write.
            If (m_CommunicationHeader.functionCode.intValue = 251) And _
               (m_CommunicationHeader.functionScope.IntValue = 251) And _
               (m_CommunicationHeader.functionStep.intValue = 251) And _
               (m_CommunicationHeader.functionChannel.intValue = 250) And _
               (m_CommunicationHeader.functionState.intValue = 0) Then

                ResetStateMashine()
                RaiseEvent DeviceControlCommunicationEstablished(0)

            Else
                'Check if the work flow should be interupted trough a privateDialog message box
                If m_privateDialogsAllowed Then

                    'Check if function needs to be terminated by the user
                    Dim myDialogResult As System.Windows.Forms.DialogResult = AppEnvironment.ShowMessage(stillRunningFunctionWarningText, "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)

                    If myDialogResult = Windows.Forms.DialogResult.Yes Then
                        CreateCommunication_AbortRunningFunction()
                    End If

                    If myDialogResult = Windows.Forms.DialogResult.No Then
                        ResetStateMashine()
                        RaiseEvent DeviceControlCommunicationEstablished(2)

                    End If
                Else
                    ' Without private dialogs, a running function is ended without asking.
                    CreateCommunication_AbortRunningFunction()

                End If

            End If

        End Sub

        ''' <summary>
        ''' Starting termination of running funtion
        ''' </summary>
        ''' <remarks>Termination is started by reseting the 
        ''' function step to zero.</remarks>
        Private Sub CreateCommunication_AbortRunningFunction()
            ' Only code, scope, step and channel are written. State and time are left to the
            ' device and read back afterwards. The header fields refer to the caller's argument
            ' objects, so the caller sees the new values too, even when the method leaves early
            ' for lack of ICommunication.
            Dim writeArgList(3) As MIDETRA.DTM.PrivateFunctions.IFunctionArgument

            'Set function code and step to zero
            m_CommunicationHeader.functionCode.intValue = 251
            m_CommunicationHeader.functionScope.IntValue = 251
            m_CommunicationHeader.functionStep.intValue = 251
            m_CommunicationHeader.functionChannel.intValue = 250

            'Build device termination communication
            If ICommunication Is Nothing Then
                ' Without ICommunication the sequence returns to idle and raises no event.
                ResetStateMashine()
                Exit Sub
            End If

            writeArgList(0) = m_CommunicationHeader.functionCode
            writeArgList(1) = m_CommunicationHeader.functionScope
            writeArgList(2) = m_CommunicationHeader.functionStep
            writeArgList(3) = m_CommunicationHeader.functionChannel

            m_MyStateMachineStatus = MyStateMachine.CreateCommunication_TerminatingRunningFunction
            WriteToDevice(writeArgList)


        End Sub

        ''' <summary>
        ''' This function starts checking, if a function is running
        ''' </summary>
        ''' <remarks>The function check automatically and repeatedly 
        ''' until the described state is reached.</remarks>
        Private Sub CreateCommunication_CheckIfFunctionTerminatingRunning()
            Dim readArgList(5) As MIDETRA.DTM.PrivateFunctions.IFunctionArgument

            If ICommunication Is Nothing Then
                ResetStateMashine()
                Exit Sub
            End If

            readArgList(0) = m_CommunicationHeader.functionScope
            readArgList(1) = m_CommunicationHeader.functionChannel
            readArgList(2) = m_CommunicationHeader.functionCode
            readArgList(3) = m_CommunicationHeader.functionStep
            readArgList(4) = m_CommunicationHeader.functionState
            readArgList(5) = m_CommunicationHeader.functionTime

            m_MyStateMachineStatus = MyStateMachine.CreateCommunication_WaitingForFunctionTermination
            ReadFromDevice(readArgList)

        End Sub

        ''' <summary>
        ''' This function waits for the termination of the v
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CreateCommunication_WaitForFunctionTerminating()
            'wait until state=0

            If (m_CommunicationHeader.functionState.IntValue = 3) And (m_CommunicationHeader.functionTime.DoubleValue > 0) Then
                'Wait until new values are ready
                Dim ms As Integer = CInt(m_CommunicationHeader.functionTime.DoubleValue * 1000 + 1)
                ' Waits functionTime seconds in 50 ms slices, rounded up. A time of 0.2 gives 201
                ' ms and five slices, so 250 ms in all. The +1 makes any positive time last at
                ' least one slice. DoEvents keeps the form responsive while waiting. A Create or
                ' Abort call that arrives meanwhile is ignored, because the state is not
                ' DoNothing.
                While ms > 0
                    'additional while loop needed for prevent halt of application
                    System.Threading.Thread.Sleep(50)
                    'additional sleep needed to terminate this thread
                    Application.DoEvents()
                    ms -= 50
                End While

                ' The counter starts at -1, so the sixth wait makes it 5 and ends the attempt with
                ' status 3. At most five re-reads follow a wait. In the abort path the count is
                ' not reset between the termination phase and the reset phase, so both phases
                ' share that budget.
                m_StepsWaitedForFunctionTermination += 1

                'The function will be terminated after adequate periode of time,
                'if the function is not terminating itself within the adequate peroide of time
                If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                    ResetStateMashine()
                    RaiseEvent DeviceControlCommunicationEstablished(3)
                    Exit Sub

                End If

                CreateCommunication_CheckIfFunctionTerminatingRunning()

            Else
                'Creation of device control communication finished
                If m_CommunicationHeader.functionState.IntValue = 0 Then
                    ResetStateMashine()
                    RaiseEvent DeviceControlCommunicationEstablished(1)

                Else
                    'Function couldn't be terminated
                    ResetStateMashine()
                    ' This branch also covers state 3 with a time of zero or less.
                    RaiseEvent DeviceControlCommunicationEstablished(3)

                End If

            End If

        End Sub

        ''' <summary>
        ''' This funcitone starts aborting the device control communication.
        ''' </summary>
        ''' <param name="functionScope"></param>
        ''' <param name="functionChannel"></param>
        ''' <param name="functionCode"></param>
        ''' <param name="functionStep"></param>
        ''' <param name="functionState"></param>
        ''' <param name="functionTime"></param>
        ''' <remarks>While waiting for a running function to be terminated, 
        ''' no further steps will be performed. After successfull termination
        ''' of the function, the function code and step will be reseted.
        ''' Therfore the device control communication will be closed and 
        ''' the PlantViewer is giving the oportunity to read general values.</remarks>
        Public Sub AbortDeviceControlCommunication(ByVal functionScope As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal functionChannel As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal functionCode As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal functionStep As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal functionState As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal functionTime As MIDETRA.DTM.PrivateFunctions.IFunctionArgument)

            'Check if state machine is in reset state
            If m_MyStateMachineStatus = MyStateMachine.DoNothing Then

                'Reset Step counter
                m_StepsWaitedForFunctionTermination = -1

                'Check if Communcation object exists
                If ICommunication Is Nothing Then
                    ' Without ICommunication the request is dropped and no event is raised.
                    ResetStateMashine()
                    Exit Sub
                End If

                'Get communication values and store them locally
                m_CommunicationHeader.functionScope = functionScope
                m_CommunicationHeader.functionChannel = functionChannel
                m_CommunicationHeader.functionCode = functionCode
                m_CommunicationHeader.functionStep = functionStep
                m_CommunicationHeader.functionState = functionState
                m_CommunicationHeader.functionTime = functionTime

                ' The abort sequence does not prompt. It first reads, waits for any running
                ' function to end, then writes the end values.
                AbortCommunication_CheckIfFunctionIsRunning()

            End If

        End Sub

        ''' <summary>
        ''' Checks regularly if function is still running.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub AbortCommunication_CheckIfFunctionIsRunning()
            Dim readArgList(5) As MIDETRA.DTM.PrivateFunctions.IFunctionArgument

            'Check if Communcation object exists
            If ICommunication Is Nothing Then
                ResetStateMashine()
                Exit Sub
            End If

            'Build device termination communication header
            readArgList(0) = m_CommunicationHeader.functionScope
            readArgList(1) = m_CommunicationHeader.functionChannel
            readArgList(2) = m_CommunicationHeader.functionCode
            readArgList(3) = m_CommunicationHeader.functionStep
            readArgList(4) = m_CommunicationHeader.functionState
            readArgList(5) = m_CommunicationHeader.functionTime

            m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForFunctionTermination
            ReadFromDevice(readArgList)

        End Sub

        ''' <summary>
        ''' Waiting for function to be terminated
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub AbortCommunication_WaitingForFunctionTermination()
            'wait until state=0

            If (m_CommunicationHeader.functionState.IntValue = 3) And (m_CommunicationHeader.functionTime.DoubleValue > 0) Then
                'Wait until new values are ready
                Dim ms As Integer = CInt(m_CommunicationHeader.functionTime.DoubleValue * 1000 + 1)
                While ms > 0
                    'additional while loop needed for prevent halt of application
                    System.Threading.Thread.Sleep(50)
                    'additional sleep needed to terminate this thread
                    Application.DoEvents()
                    ms -= 50
                End While

                'Check if maximal periode of time to wait is reached.
                'The maximal periode to wait is calculated by 
                'MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION at the beggins.
                m_StepsWaitedForFunctionTermination += 1

                'The function will be terminated after adequate periode of time,
                'if the function is not terminating itself within the adequate peroide of time
                If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                    ResetStateMashine()
                    RaiseEvent DeviceControlCommunicationEstablished(3)
                    Exit Sub
                End If

                'While the function is not terminated, this step will be repeated
                AbortCommunication_CheckIfFunctionIsRunning()

            Else
                'If state=0 Or 2, the function has been terminated. In this case, it's
                'possible to proceed with setting the time to zero. This will end the device control communication.
                m_MyStateMachineStatus = MyStateMachine.AbortCommunication_ResettingFunctionStep
                ' Unlike the create path, a state of 3 with zero or negative time also goes on to
                ' the reset write here. No completion handler branch exists for the transient
                ' ResettingFunctionStep state.
                AbortCommunication_ResetFunctionStep()

            End If

        End Sub

        ''' <summary>
        ''' Setting function step and funtion code to zero
        ''' </summary>
        ''' <remarks>This will lead to deviceControlCommunication
        ''' termination</remarks>
        Private Sub AbortCommunication_ResetFunctionStep()
            Dim writeArgList(3) As MIDETRA.DTM.PrivateFunctions.IFunctionArgument

            'Set function code and step to zero
            m_CommunicationHeader.functionCode.IntValue = 251
            m_CommunicationHeader.functionScope.IntValue = 251
            m_CommunicationHeader.functionStep.IntValue = 251
            m_CommunicationHeader.functionChannel.IntValue = 250

            'Build device termination communication
            If ICommunication Is Nothing Then
                ResetStateMashine()
                Exit Sub
            End If

            writeArgList(0) = m_CommunicationHeader.functionCode
            writeArgList(1) = m_CommunicationHeader.functionScope
            writeArgList(2) = m_CommunicationHeader.functionStep
            writeArgList(3) = m_CommunicationHeader.functionChannel

            m_MyStateMachineStatus = MyStateMachine.AbortCommunication_PerformingResetFunctionStep
            WriteToDevice(writeArgList)

        End Sub

        ''' <summary>
        ''' Checks if the funciton step is already set zo zero
        ''' </summary>
        ''' <remarks>If not the function step will be checked again.
        ''' If yes, the managed device control communication will
        ''' end</remarks>
        Private Sub AbortCommunication_CheckFunctionResetState()
            Dim readArgList(5) As MIDETRA.DTM.PrivateFunctions.IFunctionArgument

            If ICommunication Is Nothing Then
                ResetStateMashine()
                Exit Sub
            End If

            readArgList(0) = m_CommunicationHeader.functionScope
            readArgList(1) = m_CommunicationHeader.functionChannel
            readArgList(2) = m_CommunicationHeader.functionCode
            readArgList(3) = m_CommunicationHeader.functionStep
            readArgList(4) = m_CommunicationHeader.functionState
            readArgList(5) = m_CommunicationHeader.functionTime

            m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep
            ReadFromDevice(readArgList)

        End Sub

        ''' <summary>
        ''' Waiting for the funciton step to be set to Zero
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub AbortCommunication_WaitingForResetFunctionStep()
            'wait until state=0

            If (m_CommunicationHeader.functionState.IntValue = 3) And (m_CommunicationHeader.functionTime.DoubleValue > 0) Then
                'Wait until new values are ready
                Dim ms As Integer = CInt(m_CommunicationHeader.functionTime.DoubleValue * 1000 + 1)
                While ms > 0
                    'additional while loop needed for prevent halt of application
                    System.Threading.Thread.Sleep(50)
                    'additional sleep needed to terminate this thread
                    Application.DoEvents()
                    ms -= 50
                End While

                'Check if maximal periode of time to wait is reached.
                'The maximal periode to wait is calculated by 
                'm_StepsWaitedForFunctionTermination.
                m_StepsWaitedForFunctionTermination += 1

                'The function will be terminated after adequate periode of time,
                'if the function is not terminating itself within the adequate peroide of time
                If m_StepsWaitedForFunctionTermination > MAX_STEPS_TO_WAIT_FOR_FUNCTION_TERMINATION Then
                    ResetStateMashine()
                    RaiseEvent DeviceControlCommunicationEstablished(3)
                    Exit Sub

                End If

                AbortCommunication_CheckFunctionResetState()

            Else
                ' Any state other than 3 with a positive time ends the sequence. Abortd is raised
                ' with 0 whatever that state is.
                ResetStateMashine()
                RaiseEvent DeviceControlCommunicationAbortd(0)

            End If

        End Sub

#End Region

#Region "Overwritten signals from CJaldetoAuxPrivateGUIComm"

        Private Sub UserControlLoop_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished

            ' Completions are routed by the current state. Each step sets the next state before it
            ' starts its next transaction. A completion that matches a step is consumed and not
            ' forwarded.
            If Not (m_MyStateMachineStatus = MyStateMachine.DoNothing) Then
                If (m_CommunicationHeader.functionState.IntValue = 255) Then

                    If m_MyStateMachineStatus = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
                        CreateCommunication_CheckIfFunctionRunning()
                        Exit Sub
                    End If
                End If

                If m_MyStateMachineStatus = MyStateMachine.CreateCommunication_CheckFunctionRunning Then
                    CreateCommunication_CheckIfFunctionRunning()
                    Exit Sub
                End If

                If m_MyStateMachineStatus = MyStateMachine.CreateCommunication_TerminatingRunningFunction Then
                    CreateCommunication_CheckIfFunctionTerminatingRunning()
                    Exit Sub
                End If

                If m_MyStateMachineStatus = MyStateMachine.CreateCommunication_WaitingForFunctionTermination Then
                    CreateCommunication_WaitForFunctionTerminating()
                    Exit Sub
                End If

                If m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForFunctionTermination Then
                    AbortCommunication_WaitingForFunctionTermination()
                    Exit Sub
                End If

                If m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then
                    AbortCommunication_WaitingForResetFunctionStep()
                    Exit Sub
                End If

                If m_MyStateMachineStatus = MyStateMachine.AbortCommunication_PerformingResetFunctionStep Then
                    AbortCommunication_CheckFunctionResetState()
                    Exit Sub
                End If

                If m_MyStateMachineStatus = MyStateMachine.AbortCommunication_WaitingForResetFunctionStep Then
                    AbortCommunication_CheckFunctionResetState()
                    Exit Sub
                End If
            End If

            ' Reached only if no step handled the completion. Transactions are forwarded to owners
            ' only while no sequence runs.
            If m_MyStateMachineStatus = MyStateMachine.DoNothing Then
                RaiseEvent CommTransactionsFinished_S()
            End If

        End Sub

        Private Sub UserControlLoop_CommTransactionsFinishedWithError(ByVal a_args As MIDETRA.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError

            If Not (m_MyStateMachineStatus = MyStateMachine.DoNothing) Then
                ' An error during any sequence, including the abort sequence, ends it with status
                ' 3 and is not forwarded.
                ResetStateMashine()
                RaiseEvent DeviceControlCommunicationEstablished(3)
            Else
                RaiseEvent CommTransactionsFinishedWithError_S(a_args)
            End If

        End Sub

#End Region

#Region "Overridden signals from CJaldetoAuxPrivateGUIComm"
        ''' <summary>
        ''' Owners subscribe to these instead of the base events, so they never see the transactions
        ''' of the device-function sequences.
        ''' </summary>
        Public Event CommTransactionsFinished_S()
        Public Event CommTransactionsFinishedWithError_S(ByVal a_args As MIDETRA.DTM.PrivateFunctions.ICommunicationItemEventArgs)
#End Region

    End Class
End Namespace
