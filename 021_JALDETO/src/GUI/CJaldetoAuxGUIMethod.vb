Option Strict Off
Option Explicit On

Imports System.ComponentModel

Imports MIDETRA.DTM.PrivateFunctions
Imports System.Windows.Forms

Imports JALDETO.GUI.Controls
Imports System.Drawing

Namespace GUI
    ''' <summary>
    ''' Provides the user interface of the device view.
    ''' </summary>
    ''' <remarks>
    ''' The class gives access to the progress bar and enables users to change view state and add pages from the wizard.
    ''' </remarks>
    <CLSCompliant(False)> _
    <Obsolete("For new implementations use class JALDETO.GUI.CWizardCtrl.")> _
    Partial Public Class CJaldetoAuxGUIMethod
        Inherits CJaldetoAuxPrivateGUIComm
        Implements IJaldetoCtrl

        ''' <summary>
        ''' Initializes a new instance of the CJaldetoAuxGUIMethod class.
        ''' </summary>
        ''' <param name="a_args">array of IFunctionArguments</param>
        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.New(a_args, a_env)

            'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
            InitializeComponent()

            ' Must follow InitializeComponent: Panel2 and CJaldetoProgressBar1 are created there
            ' and would still be Nothing here otherwise.
            SetStyleGuideColors()
            'add infos to translator
            Translator.RegisterCtrl(Me.CJaldetoProgressBar1)
            ' Registration must come after InitializeComponent because the progress bar instance
            ' only exists from there.
            Translator.RegisterCtrl(Me)
            ' TranslatorKey is still empty at this point, so the designer caption stays until a
            ' key is set and SetLanguage is called again.
            SetLanguage(a_env.Language)
        End Sub


        ''' <summary>
        ''' Leaves only the designer defaults: no style-guide colors, no translator registration,
        ''' caption "Caption", three steps at state 0.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
            InitializeComponent()

            'Fügen Sie alle Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        End Sub

        ''' <summary>
        ''' Match the designed size of 600 x 500.
        ''' </summary>
        Private Const MIN_HEIGHT As Integer = 500
        Private Const MIN_WIDTH As Integer = 600

        ''' <summary>
        ''' Gets or sets the number of steps in the progress wizard.
        ''' </summary>
        Public Property Steps() As Integer
            Get
                ' Passed straight through to the progress bar; no range check is made here.
                Return CJaldetoProgressBar1.Steps
            End Get
            Set(ByVal value As Integer)
                CJaldetoProgressBar1.Steps = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the current state of the wizard.
        ''' </summary>
        Public Property State() As Integer
            Get
                Return CJaldetoProgressBar1.State
            End Get
            Set(ByVal value As Integer)
                CJaldetoProgressBar1.State = value
            End Set
        End Property

        ''' <summary>
        ''' Get or set the caption for the method.
        ''' </summary>
        Public Property Caption() As String
            Get
                Return Label1.Text
            End Get
            Set(ByVal Value As String)
                Label1.Text = Value
            End Set
        End Property

        ''' <summary>
        ''' Sets the colors of the elements according to the style guide.
        ''' </summary>
        Private Sub SetStyleGuideColors()
            Me.BackColor = CStyleGuideColors.COLOR_BACK_APP_AREA
            Me.Panel2.BackColor = CStyleGuideColors.COLOR_NAVIGATION
            ' The progress bar takes the manufacturer identification color, replacing the 203,
            ' 225, 241 set by the designer.
            Me.CJaldetoProgressBar1.BackColor = ManufacturerInfo.IdentificationAreaBackColor
        End Sub

        ''' <summary>
        ''' Gets or sets the background color of the control.
        ''' </summary>
        Public Overrides Property BackColor() As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
            End Set
        End Property

        ''' <summary>
        ''' Change the label if the state changed. Event will rise if back button is pressed.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="NewState"></param>
        ''' <remarks></remarks>
        Protected Overridable Sub StateChanged(ByVal sender As CJaldetoButton, ByVal NewState As Integer) Handles CJaldetoProgressBar1.StateChanged
        End Sub

        ''' <summary>
        ''' Sets the language.
        ''' </summary>
        ''' <param name="a_translator">The translator to be used.</param>
        Public Overloads Sub SetLanguage(ByVal a_translator As CJaldetoPrivateGUITranslator) Implements Controls.IJaldetoCtrl.SetLanguage
            ' The caption is only replaced when a key has been set; otherwise the current text,
            ' including one set through Caption, is kept.
            If Not m_TranslatorKey Is String.Empty Then
                Me.Label1.Text = a_translator.GetEntry(m_TranslatorKey)
            End If
        End Sub

#Region "Properties"
        ''' <summary>
        ''' string for the control to translate.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_TranslatorKey As String = String.Empty

        Public Property TranslatorKey() As String Implements Controls.IJaldetoCtrl.TranslatorKey
            Get
                Return m_TranslatorKey
            End Get
            Set(ByVal Value As String)
                ' Nothing is stored as an empty string, so m_TranslatorKey is never Nothing.
                If Not Value Is Nothing Then
                    m_TranslatorKey = Value
                Else
                    m_TranslatorKey = String.Empty
                End If
            End Set
        End Property
#End Region
    End Class
End Namespace
