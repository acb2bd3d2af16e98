' Shows a single reset command whose headline, labels, button text and messages come from
' translated function arguments. When the user presses the button and confirms with Yes, the
' argument at index 4 is written to the device. A two-value state records whether a write is
' pending: the click path moves it to PerformingReset, and the communication-finished handlers
' move it back and re-enable the button. The constructor must load the dictionaries, create the
' tooltip and set the language before it checks for a connection, because only SetLanguage fills
' in the not-connected message.
Imports MIDETRA.DTM.PrivateFunctions

Namespace PrFunc_ha45B900

    <CLSCompliant(False)> Partial Public Class COneCommandReset

#Region "Member declarations"

        ''' <summary>
        ''' This only changes in the click path and the communication handlers, and clicks are
        ''' ignored unless it is WaitingForUserInput.
        ''' </summary>
        Private m_MyState As MyState
        Private m_Tooltip As System.Windows.Forms.ToolTip
        ''' <summary>
        ''' These are positions into FunctionArguments, and each Value read here is a translator
        ''' key, except the argument at index 4, which is written to the device untranslated.
        ''' </summary>
        Private Const HEADLINE_TEXT_INDEX As Integer = 0
        Private Const RESET_FUNCTION_NAME_TEXT_INDEX As Integer = 1
        Private Const BUTTON_PERFORM_ACTION_TEXT_INDEX As Integer = 2
        Private Const MESSAGE_DEVICE_NOT_CONNECTED_INDEX As Integer = 3
        Private Const COMMUNICATION_ABORT_PARAMETER_INDEX As Integer = 4
        Private Const USER_QUESTION_REALLY_PERFORM As Integer = 5
        Private Const HELP_TEXT_INDEX As Integer = 5
        ''' <summary>
        ''' SetLanguage fills this in, so it stays empty until a language has been set.
        ''' </summary>
        Private m_DeviceNotConnectedText As String = ""

#End Region

#Region "Public Interface"

        Public Sub New()
            InitializeComponent()
        End Sub

        Public Sub New(ByVal a_args() As IFunctionArgument, _
                       ByVal a_env As IAppEnvironment)
            MyBase.New(a_args, a_env)
            InitializeComponent()
            Me.Translator.AddDictionaryFile("DTMDataModel")
            Me.Translator.AddDictionaryFile("DTMFunctions")
            ' This must run before SetLanguage, which calls RemoveAll on the tooltip created here.
            InitializeParameter()
            Me.SetLanguage(Me.AppEnvironment.Language)

            ' The control stays disabled until OnUpdateDataToExternalControlFinished finds a
            ' communication object.
            If (Me.ICommunication Is Nothing) Then
                Me.Enabled = False
                a_env.ShowMessage(m_DeviceNotConnectedText, "", MessageBoxButtons.OK, _
                                  MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            End If

        End Sub

        Private Sub EnableButton()
            Button1PerformReset.Enabled = True
        End Sub

        Private Sub DisableButton()
            Button1PerformReset.Enabled = False
        End Sub

        Private Sub InitializeParameter()
            ' Colors
            Panel1.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION
            Panel2.BackColor = JALDETO.GUI.CStyleGuideColors.COLOR_BACK_ORIENTATION

            ' State
            m_MyState = MyState.WaitingForUserInput

            ' ToolTip
            m_Tooltip = New ToolTip()
        End Sub


        Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
            MyBase.SetLanguage(a_strLanguage)
            Me.LabelHeadline.Text = Me.Translator.GetEntry(Me.FunctionArguments(HEADLINE_TEXT_INDEX).Value)
            Me.Label1RestFunctionName.Text = Me.Translator.GetEntry(Me.FunctionArguments(RESET_FUNCTION_NAME_TEXT_INDEX).Value)
            m_DeviceNotConnectedText = Me.Translator.GetEntry(Me.FunctionArguments(MESSAGE_DEVICE_NOT_CONNECTED_INDEX).Value)
            Me.Button1PerformReset.Text = Me.Translator.GetEntry(Me.FunctionArguments(BUTTON_PERFORM_ACTION_TEXT_INDEX).Value)

            ' Show Tooltip
            If Me.FunctionArguments.Length > HELP_TEXT_INDEX Then
                ' Clearing first lets a language change replace the old tooltips rather than add
                ' to them, and 15000 ms keeps them shown for 15 seconds.
                m_Tooltip.RemoveAll()
                m_Tooltip.AutoPopDelay = 15000
                Me.m_Tooltip.SetToolTip(Me.Label1RestFunctionName, Me.Translator.GetEntry(Me.FunctionArguments(HELP_TEXT_INDEX).Value))
                Me.m_Tooltip.SetToolTip(Me.Button1PerformReset, Me.Translator.GetEntry(Me.FunctionArguments(HELP_TEXT_INDEX).Value))
            End If
        End Sub


#End Region

#Region "Event handler button"

        Private Sub Button1PerformReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1PerformReset.Click
            If Me.m_MyState = MyState.WaitingForUserInput Then
                Dim result As DialogResult
                ' The button is disabled before the dialog opens so that a second click cannot
                ' start another reset. The No path and the communication handlers re-enable it.
                DisableButton()
                result = Me.AppEnvironment.ShowMessage(Me.Translator.GetEntry(Me.FunctionArguments(USER_QUESTION_REALLY_PERFORM).Value), "", MessageBoxButtons.YesNo, _
                                    MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                If (result = DialogResult.Yes) Then
                    AbortPendingEditSession()
                Else
                    EnableButton()
                End If
            End If
        End Sub

#End Region


#Region "Communication"

        Private Sub OnUpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
            If (Me.AppEnvironment.Communication Is Nothing) Then
                Me.Enabled = False
            Else
                Me.Enabled = True
            End If
        End Sub

        Private Sub AbortPendingEditSession()
            Me.m_MyState = MyState.PerformingReset

            ' This is a one-element array because WriteToDevice takes a list of arguments.
            Dim args(0) As IFunctionArgument

            ' write any value to the parameter
            args(0) = Me.FunctionArguments(COMMUNICATION_ABORT_PARAMETER_INDEX)
            ' The state is not reset here but in the CommTransactionsFinished handlers.
            WriteToDevice(args)

        End Sub

        ''' <summary>
        ''' A failed write returns to the waiting state and re-enables the button.
        ''' </summary>
        Private Sub OnCommTransactionsFinishedWithError(ByVal a_args As MIDETRA.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
            If Me.m_MyState = MyState.PerformingReset Then
                EnableButton()
            End If
            ' This is set even when no reset was pending, unlike in the success handler.
            Me.m_MyState = MyState.WaitingForUserInput
        End Sub

        Private Sub OnCommTransactionsFinished() Handles MyBase.CommTransactionsFinished
            ' Finished transactions that this reset did not start leave the button and the state
            ' unchanged.
            If Me.m_MyState = MyState.PerformingReset Then
                EnableButton()
                Me.m_MyState = MyState.WaitingForUserInput
            End If
        End Sub


#End Region

#Region "Myenum"
        Private Enum MyState
            WaitingForUserInput
            PerformingReset
        End Enum
#End Region

    End Class

End Namespace
