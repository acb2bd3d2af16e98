Namespace GUI.Controls
    ''' <summary>
    ''' The navigation bar of a wizard: Back, Next and Cancel buttons and the page count. The pages
    ''' are the states 0 to Steps. Next goes to the following state (after the last one back to 0),
    ''' Back to the previous one and Cancel to 0; each change, and each setting of State, raises
    ''' StateChanged with the button that caused it (Nothing when State was set).
    ''' </summary>
    Public Class CJaldetoProgressBar
        Inherits System.Windows.Forms.UserControl
        Implements IJaldetoCtrl

        ''' <summary>
        ''' NewState is the state already stored, so a handler reading State sees the same number;
        ''' sender is Nothing when the change came from setting State.
        ''' </summary>
        Public Event StateChanged(ByVal sender As CJaldetoButton, ByVal NewState As Integer)

        Private WithEvents m_BackButton As New CJaldetoButton
        Private WithEvents m_NextButton As New CJaldetoButton
        Private WithEvents m_CancelButton As New CJaldetoButton
        Private m_StepLabel As New Label
        ''' <summary>
        ''' Steps is the last state, not the page count: with Steps 3 there are four pages, states 0
        ''' to 3.
        ''' </summary>
        Private m_Steps As Integer = 1
        Private m_State As Integer = 0
        Private m_TranslatorKey As String = String.Empty

        Public Sub New()
            MyBase.New()
            ' These English captions stay until SetLanguage runs; after it, a key missing from
            ' every dictionary shows as the key itself, such as CAP_BtnBack.
            m_BackButton.Text = "< Back"
            m_BackButton.TranslatorKey = "CAP_BtnBack"
            m_NextButton.Text = "Next >"
            m_NextButton.TranslatorKey = "CAP_BtnNext"
            m_CancelButton.Text = "Cancel"
            m_CancelButton.TranslatorKey = "CAP_BtnCancel"
            For Each button As CJaldetoButton In New CJaldetoButton() {m_BackButton, m_NextButton, m_CancelButton}
                button.Dock = DockStyle.Right
                button.Width = 90
                Controls.Add(button)
            Next
            m_StepLabel.Dock = DockStyle.Fill
            m_StepLabel.TextAlign = ContentAlignment.MiddleLeft
            Controls.Add(m_StepLabel)
            ' With State 0 and Steps 1 the label starts as "1 / 2".
            ShowStep()
        End Sub

        ''' <summary>
        ''' The buttons are exposed so that a form can change them; ChangeState still sets their
        ''' Enabled on every state change.
        ''' </summary>
        Public ReadOnly Property BackButton() As CJaldetoButton
            Get
                Return m_BackButton
            End Get
        End Property

        Public ReadOnly Property NextButton() As CJaldetoButton
            Get
                Return m_NextButton
            End Get
        End Property

        Public ReadOnly Property CancelButton() As CJaldetoButton
            Get
                Return m_CancelButton
            End Get
        End Property

        Public Property BackButtonEnabled() As Boolean
            Get
                Return m_BackButton.Enabled
            End Get
            Set(ByVal Value As Boolean)
                m_BackButton.Enabled = Value
            End Set
        End Property

        Public Property NextButtonEnabled() As Boolean
            Get
                Return m_NextButton.Enabled
            End Get
            Set(ByVal Value As Boolean)
                m_NextButton.Enabled = Value
            End Set
        End Property

        Public Property CancelButtonEnabled() As Boolean
            Get
                Return m_CancelButton.Enabled
            End Get
            Set(ByVal Value As Boolean)
                m_CancelButton.Enabled = Value
            End Set
        End Property

        Public Property Steps() As Integer
            Get
                Return m_Steps
            End Get
            Set(ByVal Value As Integer)
                m_Steps = Value
                ' Changing Steps only redraws the count; State is kept as it is and no
                ' StateChanged is raised.
                ShowStep()
            End Set
        End Property

        Public Property State() As Integer
            Get
                Return m_State
            End Get
            Set(ByVal Value As Integer)
                ' Goes through ChangeState, so setting even the current value again refreshes the
                ' buttons and raises StateChanged.
                ChangeState(Nothing, Value)
            End Set
        End Property

        ''' <summary>
        ''' Back and Cancel are offered past the first page; the handler of StateChanged may
        ''' change that.
        ''' </summary>
        Private Sub ChangeState(ByVal a_sender As CJaldetoButton, ByVal a_NewState As Integer)
            m_State = a_NewState
            ' Back and Cancel are enabled past state 0 and Next always, all before the event, so a
            ' StateChanged handler has the last word on all three.
            m_BackButton.Enabled = m_State > 0
            m_CancelButton.Enabled = m_State > 0
            m_NextButton.Enabled = True
            ShowStep()
            RaiseEvent StateChanged(a_sender, m_State)
        End Sub

        Private Sub ShowStep()
            ' The label counts from 1: State 2 with Steps 4 shows "3 / 5".
            m_StepLabel.Text = (m_State + 1).ToString() & " / " & (m_Steps + 1).ToString()
        End Sub

        Private Sub m_NextButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_NextButton.Click
            ' At the last state (State = Steps) Next wraps to 0, so with Steps 2 the states go 0,
            ' 1, 2, 0.
            If m_State < m_Steps Then
                ChangeState(m_NextButton, m_State + 1)
            Else
                ChangeState(m_NextButton, 0)
            End If
        End Sub

        Private Sub m_BackButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_BackButton.Click
            ' At state 0 Back does nothing and raises no event.
            If m_State > 0 Then
                ChangeState(m_BackButton, m_State - 1)
            End If
        End Sub

        Private Sub m_CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_CancelButton.Click
            ' Cancel raises StateChanged on every click, even when the state is 0 already, with
            ' the Cancel button as sender.
            ChangeState(m_CancelButton, 0)
        End Sub

        Public Property TranslatorKey() As String Implements IJaldetoCtrl.TranslatorKey
            Get
                Return m_TranslatorKey
            End Get
            Set(ByVal Value As String)
                m_TranslatorKey = Value
            End Set
        End Property

        Public Sub SetLanguage(ByVal a_translator As CJaldetoPrivateGUITranslator) Implements IJaldetoCtrl.SetLanguage
            ' Each button translates itself by its own key (CAP_BtnBack, CAP_BtnNext,
            ' CAP_BtnCancel), so registering the bar with the translator is enough to translate
            ' all three.
            m_BackButton.SetLanguage(a_translator)
            m_NextButton.SetLanguage(a_translator)
            m_CancelButton.SetLanguage(a_translator)
        End Sub
    End Class
End Namespace
