' A user control that resets a device through a staged device-control communication and shows its
' progress on a bar that runs from 0 to 400. A confirmed button click opens the communication. The
' established notification writes the reset request. The transactions-finished notification can
' wait, then aborts the communication. The aborted notification fills the bar, and a timer returns
' the control to its starting state. One state field gates every handler, so a notification that
' arrives in the wrong stage sends the control back to Initial instead of advancing it.
Option Strict On
Option Explicit On
Option Infer Off

Imports MIDETRA.DTM.PrivateFunctions
Imports JALDETO.VALMERIA.HART.FDT12.DTMFunctions
Imports JALDETO.GUI

Namespace PrFunc_ha45B900
    Public Class ResetFunction
        Inherits CJaldetoAuxPrivateGUICommWithDeviceFunctionHandling
#Region " Windows Form Designer generated code "

        Public Sub New()
            MyBase.New()
            'This call is required by the Windows Form Designer.
            InitializeComponent()
            'Add any initialization after the InitializeComponent() call
        End Sub

        ''' <summary>
        ''' InitializeParameter has to run before SetLanguage, because SetLanguage reads the
        ''' argument entries and the progress label that it creates.
        ''' </summary>
        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.New(a_args, a_env)
            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
            InitializeParameter()


            ' The dictionaries are registered before SetLanguage so that the headline, label and
            ' button keys can be looked up in them.
            Translator.AddDictionaryFile("DTMFunctions")
            Translator.AddDictionaryFile("DTMDataModel")

            SetLanguage(AppEnvironment.Language)

        End Sub

        Private Sub InitializeParameter()
            ' set the backcolor
            Panel1.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION
            Panel2.BackColor = CStyleGuideColors.COLOR_BACK_ORIENTATION

            ' Initialize Parameter

            m_MyState = MyState.[Initial]
            m_Functions = New Collection()

            ' Take over arguments
            m_ArgData.headLine = FunctionArguments(0)   'ENUMERATION  User control parameters
            m_ArgData.functionScope = FunctionArguments(1)
            m_ArgData.functionChannel = FunctionArguments(2)
            m_ArgData.functionCode = FunctionArguments(3)
            m_ArgData.functionStep = FunctionArguments(4)
            m_ArgData.functionState = FunctionArguments(5)
            m_ArgData.functionTime = FunctionArguments(6)
            m_ArgData.functionLabel = FunctionArguments(7)
            m_ArgData.functionButton = FunctionArguments(8)
            m_ArgData.functionCodeValue = FunctionArguments(9)
            m_ArgData.doWaiting = FunctionArguments(10)

            ' The progress label and bar are built here in code rather than in the designer, and
            ' both are placed in Panel2.
            m_LabelOverallProgress = New Label()
            m_LabelOverallProgress.AutoSize = False
            m_LabelOverallProgress.Location = New System.Drawing.Point(LABEL_OVERALL_PROGRESS_POSITION_X, LABEL_OVERALL_PROGRESS_POSITION_Y)
            m_LabelOverallProgress.Size = New System.Drawing.Size(LABEL_OVERALL_PROGRESS_SIZE_X, LABEL_OVERALL_PROGRESS_SIZE_Y)

            Panel2.Controls.Add(m_LabelOverallProgress)

            m_Progressbar = New ProgressBar()
            m_Progressbar.Location = New System.Drawing.Point(PROGRESSBAR_POSITION_X, PROGRESSBAR_POSITION_Y)
            m_Progressbar.Name = "ProgressBar1"
            m_Progressbar.Size = New System.Drawing.Size(PROGRESSBAR_SIZE_X, PROGRESSBAR_SIZY_Y)
            ' The bar advances in stages: 100 when communication is established, 200 when the
            ' reset write completes, up to about 299 during the optional wait, and 400 once the
            ' abort succeeds.
            m_Progressbar.Maximum = 400
            m_Progressbar.Step = 1
            m_Progressbar.Value = 0
            m_Progressbar.TabIndex = 100
            m_Progressbar.Visible = False
            Panel2.Controls.Add(m_Progressbar)

        End Sub
#End Region


#Region "Consts"
        Private Const TRANSLATION_ID_OVERALL_PROGRESS As String = "Reset.OVERALL_PROGRESS"
        Private Const TRANSLATION_USER_QUESTION As String = "Reset.UserQuestion"

        Private Const LABEL_HEADLINE_POSITION_START_X As Integer = 10
        Private Const LABEL_HEADLINE_POSITION_START_Y As Integer = 10
        Private Const LABEL_HEADLINE_SIZE_X As Integer = 200
        Private Const LABEL_HEADLINE_SIZE_Y As Integer = 16

        Private Const LABEL_OVERALL_PROGRESS_POSITION_X As Integer = 10
        Private Const LABEL_OVERALL_PROGRESS_POSITION_Y As Integer = 13
        Private Const LABEL_OVERALL_PROGRESS_SIZE_X As Integer = 150
        Private Const LABEL_OVERALL_PROGRESS_SIZE_Y As Integer = 16

        Private Const PROGRESSBAR_POSITION_X As Integer = 10
        Private Const PROGRESSBAR_POSITION_Y As Integer = 13
        Private Const PROGRESSBAR_SIZE_X As Integer = 600
        Private Const PROGRESSBAR_SIZY_Y As Integer = 16

        Private Const LABEL_FUNCTION_POSITION_START_X As Integer = 10
        Private Const Label_FUNCTION_SIZE_X As Integer = 200
        Private Const Label_FUNCTION_SIZE_Y As Integer = 16

        Private Const TEXTBOX_POSITION_START_X As Integer = 230
        Private Const TEXTBOX_Size_X As Integer = 93
        Private Const TEXTBOX_Size_Y As Integer = 20

        Private Const LABEL_UNITS_POSITION_START_X As Integer = 330
        Private Const LABEL_UNITS_SIZE_X As Integer = 40
        Private Const LABEL_UNITS_SIZE_Y As Integer = 16

        Private Const BUTTON_EXCECUTE_POSITION_START_X As Integer = 400
        Private Const BUTTON_EXCECUTE_SIZE_X As Integer = 130
        Private Const BUTTON_EXCECUTE_SIZE_Y As Integer = 20

        ' start of the array of handling function
        Private Const FUNCTION_ARRAY_START_Y As Integer = 65
        Private Const FUNCTION_ARRAY_GAP_X As Integer = 28
#End Region


#Region "Types"
        ''' <summary>
        ''' The states follow Initial, then SetupCommunication on a confirmed click, then
        ''' PerformingResetFunction after the write, then AbortCommunication after the write
        ''' completes, then back to Initial.
        ''' </summary>
        Private Enum MyState
            Initial = 0
            SetupCommunication
            PerformingResetFunction
            AbortCommunication
        End Enum

#End Region

#Region "Variables"
        Private m_MyState As MyState
        Private m_ArgData As ArgData

        Private m_Functions As Collection = New Collection()

        Private m_TextWaitingForDevice As String

#End Region


#Region "Methods and properties"
        Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
            MyBase.SetLanguage(a_strLanguage)

            LabelHeadline.Text = Translator.GetEntry(m_ArgData.headLine.Value)

            m_LabelOverallProgress.Text = Translator.GetEntry(TRANSLATION_ID_OVERALL_PROGRESS)

            Label1RestFunctionName.Text = Translator.GetEntry(m_ArgData.functionLabel.Value)
            Button1PerformReset.Text = Translator.GetEntry(m_ArgData.functionButton.Value)

        End Sub

        ''' <summary>
        ''' Every terminal path ends here: success after the timer, error statuses, unexpected
        ''' notifications and communication errors. It hides and clears the bar and re-enables the
        ''' button for the next run.
        ''' </summary>
        Private Sub SetStateToInitial()
            m_Progressbar.Value = 0
            m_Progressbar.Visible = False
            m_MyState = MyState.[Initial]
            Button1PerformReset.Enabled = True
        End Sub

        ''' <summary>
        ''' The scope, channel and step values are overwritten on the same argument objects that
        ''' were passed to CreateDeviceControlCommunication. The later abort call therefore receives
        ''' these values. The code value comes from functionCodeValue.
        ''' </summary>
        Private Sub PerformResetFunction()
            ' Perform the Reset of the Device
            ' data fills from the argument
            m_ArgData.functionScope.IntValue = 0
            m_ArgData.functionChannel.IntValue = 250
            m_ArgData.functionCode.IntValue = m_ArgData.functionCodeValue.IntValue
            m_ArgData.functionStep.IntValue = 1

            ' PerformWriteAction
            Dim args(3) As IFunctionArgument
            args(0) = m_ArgData.functionScope
            args(1) = m_ArgData.functionChannel
            args(2) = m_ArgData.functionCode
            args(3) = m_ArgData.functionStep

            WriteToDevice(args)

            ' The state changes only after the write is issued, so that CommTransactionsFinished_S
            ' treats the next completion as the end of the reset write.
            m_MyState = MyState.PerformingResetFunction

        End Sub

#End Region

#Region " Communication "

#Region " Private Helpers "

#End Region ' Private Helpers

#Region " Overrides "

        ' if we get status informations from the device
        Private Sub FunctionDeviceControlCommunicationEstablished(ByVal status As Integer) Handles Me.DeviceControlCommunicationEstablished

            ' Status 0 or 1 means success, and statuses 2 and 3 cancel the run. In
            ' SetupCommunication, a status above 3 falls through to the empty Else branch and
            ' leaves the state unchanged.
            If m_MyState = MyState.SetupCommunication And status <= 1 Then
                m_Progressbar.Value = 100
                PerformResetFunction()
            ElseIf m_MyState = MyState.SetupCommunication And status = 2 Then
                ' Notification not yet received
                SetStateToInitial()
            ElseIf m_MyState = MyState.SetupCommunication And status = 3 Then
                ' Notification timeout elapsed.
                SetStateToInitial()
            ElseIf m_MyState <> MyState.SetupCommunication Then
                ' Unexpected Response Error
                SetStateToInitial()
            Else

            End If

        End Sub

        ' if we get status informations from the device
        Private Sub FunctionDeviceControlCommunicationAbortd(ByVal status As Integer) Handles Me.DeviceControlCommunicationAbortd
            ' A notification received outside AbortCommunication resets the control. Inside it,
            ' only statuses 0 and 1 act, and any other status leaves the state as it is.
            If m_MyState = MyState.AbortCommunication Then

                If status = 0 Then

                    ' The bar is filled, but the return to Initial is deferred to Timer1 so that
                    ' the full bar stays visible for one tick.
                    m_Progressbar.Value = 400
                    ' Start time needed for displaying last step/pass state
                    Timer1.Start()
                End If

                If status = 1 Then
                    ' Service not translated or alreadey stopped
                    SetStateToInitial()
                End If
            Else


                SetStateToInitial()
            End If
        End Sub

        ''' <summary>
        ''' The timer is stopped on its first tick, so it fires only once per run.
        ''' </summary>
        Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
            Timer1.Stop()
            SetStateToInitial()
        End Sub


        ''' <summary>
        ''' The two checks are separate, so a click in any state other than Initial does nothing.
        ''' The button is also disabled while a run is active.
        ''' </summary>
        Private Sub ButtonFunctionClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1PerformReset.Click

            If m_MyState = MyState.[Initial] And Me.ICommunication Is Nothing Then
                ' show a message that the communication could not be established
                AppEnvironment.ShowMessage(Translator.GetEntry("msg_DeviceIsNotConnected"), "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            End If


            If m_MyState = MyState.[Initial] And Me.ICommunication IsNot Nothing Then

                Dim res As DialogResult

                res = AppEnvironment.ShowMessage(Translator.GetEntry(TRANSLATION_USER_QUESTION), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                If res = DialogResult.Yes Then

                    ' botton has to diable
                    Button1PerformReset.Enabled = False
                    m_MyState = MyState.SetupCommunication
                    m_Progressbar.Visible = True
                    ' This call starts the sequence, and its result arrives through the
                    ' DeviceControlCommunicationEstablished handler rather than as a return value.
                    CreateDeviceControlCommunication(m_ArgData.functionScope, m_ArgData.functionChannel, m_ArgData.functionCode, m_ArgData.functionStep, m_ArgData.functionState, m_ArgData.functionTime)
                End If

            End If

        End Sub

        ''' <summary>
        ''' If functionState holds &amp;HFF, the run is abandoned. Otherwise, a completion only
        ''' advances the run when it follows the reset write. Completions in any other state are
        ''' ignored.
        ''' </summary>
        Private Sub UserControl_CommTransactionsFinished_S() Handles MyBase.CommTransactionsFinished_S
            ' check the state and do the next action

            If m_ArgData.functionState.IntValue = &HFF Then
                'Abort
                SetStateToInitial()
            Else
                If m_MyState = MyState.PerformingResetFunction Then
                    m_MyState = MyState.AbortCommunication
                    m_Progressbar.Value = 200
                    ' if a waiting for sensor start is needed
                    If m_ArgData.functionCodeValue.IntValue = 3 Then
                        ' The loop counts down from doWaiting in steps of 50, sleeping 50 ms each
                        ' time, so the total wait is about doWaiting milliseconds. With 1000, the
                        ' bar moves through 199, 249 at i=500 and 294 at i=50, over 20 passes. A
                        ' doWaiting of 0 or less skips the loop, which also avoids dividing by
                        ' zero.
                        For i As Integer = m_ArgData.doWaiting.IntValue To 1 Step -50
                            m_Progressbar.Value = CType((200 + 100 / (m_ArgData.doWaiting.IntValue / 1000) * ((m_ArgData.doWaiting.IntValue / 1000) - (i / 1000))) - 1, Integer)
                            System.Threading.Thread.Sleep(50)
                            ' DoEvents keeps the form repainting the bar while Sleep blocks this
                            ' thread.
                            System.Windows.Forms.Application.DoEvents()
                        Next
                    End If
                    ' The abort reuses the argument values written by PerformResetFunction, and
                    ' its outcome arrives in the DeviceControlCommunicationAbortd handler.
                    AbortDeviceControlCommunication(m_ArgData.functionScope, m_ArgData.functionChannel, m_ArgData.functionCode, m_ArgData.functionStep, m_ArgData.functionState, m_ArgData.functionTime)
                Else

                End If
            End If
        End Sub

        ''' <summary>
        ''' Any failed transaction ends the run immediately, whatever the current state.
        ''' </summary>
        Private Sub UserControl_CommTransactionsFinishedWithError_S(ByVal a_args As ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError_S
            'Errors must reset the function state to standby
            SetStateToInitial()
        End Sub

#End Region ' Overrides

#End Region ' Communication


#Region " Arguments "

        ''' <summary>
        ''' These fields hold references to the host's argument objects, so changes made to their
        ''' values through m_ArgData act on those same objects.
        ''' </summary>
        Private Structure ArgData
            Public headLine As IFunctionArgument
            Public functionScope As IFunctionArgument
            Public functionChannel As IFunctionArgument
            Public functionCode As IFunctionArgument
            Public functionStep As IFunctionArgument
            Public functionState As IFunctionArgument
            Public functionTime As IFunctionArgument
            Public functionLabel As IFunctionArgument
            Public functionButton As IFunctionArgument
            Public functionCodeValue As IFunctionArgument
            Public doWaiting As IFunctionArgument
        End Structure
#End Region ' Arguments

#Region "Layout"
        Private m_LabelOverallProgress As Label
        Private m_Progressbar As ProgressBar
#End Region
    End Class
End Namespace
