Imports MIDETRA.DTM.PrivateFunctions

Namespace GUI
    ''' <summary>
    ''' Base of the private-function screens: the control that a private function hands to the
    ''' DTM. It keeps the function's arguments and the application environment, and translates
    ''' its texts with a translator that holds DtmLib's dictionary (screens add their own).
    ''' </summary>
    <CLSCompliant(False)> _
    Public Class CJaldetoAuxPrivateGUI
        Inherits System.Windows.Forms.UserControl
        Implements IExternGUIControl

        Private m_Args() As IFunctionArgument
        Private m_Env As IAppEnvironment
        Private m_Translator As CJaldetoPrivateGUITranslator
        Private m_Locked As Boolean = False

        Public Event updateDataEvent As UpdateDataEventHandler Implements IExternGUIControl.updateDataEvent
        Public Event OpenDTMFunctionNodeRequestedEvent As OpenDTMFunctionNodeRequestedEventHandler Implements IExternGUIControl.OpenDTMFunctionNodeRequestedEvent
        Public Event ReadWriteRequestedEvent As ReadWriteRequestedEventHandler Implements IExternGUIControl.ReadWriteRequestedEvent
        ''' <summary>
        ''' Raised when the DTM has handed new argument values to the screen.
        ''' </summary>
        Public Event UpdateDataToExternalControlFinished()

        ''' <summary>
        ''' For the designer only: no arguments, no environment, no translator.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
            MyBase.New()
            m_Args = a_args
            m_Env = a_env
            m_Translator = New CJaldetoPrivateGUITranslator(a_env)
        End Sub

        Public ReadOnly Property Translator() As CJaldetoPrivateGUITranslator
            Get
                Return m_Translator
            End Get
        End Property

        Public ReadOnly Property AppEnvironment() As IAppEnvironment
            Get
                Return m_Env
            End Get
        End Property

        Public ReadOnly Property FunctionArguments() As IFunctionArgument()
            Get
                Return m_Args
            End Get
        End Property

        Public Overridable ReadOnly Property ExternControl() As System.Windows.Forms.Control Implements IExternGUIControl.ExternControl
            Get
                Return Me
            End Get
        End Property

        Public Property Locked() As Boolean Implements IExternGUIControl.Locked
            Get
                Return m_Locked
            End Get
            Set(ByVal Value As Boolean)
                m_Locked = Value
            End Set
        End Property

        Public ReadOnly Property PerformResize() As Boolean Implements IExternGUIControl.PerformResize
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Asked by the DTM before it closes the screen; False keeps it open.
        ''' </summary>
        Public Overridable Function Close() As Boolean Implements IExternGUIControl.Close
            Return True
        End Function

        ''' <summary>
        ''' Reads the dictionaries in the language and sets the texts of the registered controls.
        ''' </summary>
        Public Overridable Sub SetLanguage(ByVal a_strLanguage As String) Implements IExternGUIControl.SetLanguage
            If Not m_Translator Is Nothing Then
                m_Translator.RunTranslation(a_strLanguage)
            End If
        End Sub

        ''' <summary>
        ''' The DTM takes over the values of the screen's arguments into its parameters.
        ''' </summary>
        Public Overridable Sub UpdateDataFromExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment) Implements IExternGUIControl.UpdateDataFromExternalControl
            If a_parameters Is Nothing OrElse m_Args Is Nothing Then Return
            For i As Integer = 0 To Math.Min(a_parameters.Length, m_Args.Length) - 1
                If Not a_parameters(i) Is m_Args(i) Then
                    a_parameters(i).Value = m_Args(i).Value
                End If
            Next
        End Sub

        ''' <summary>
        ''' The DTM hands the screen the current arguments.
        ''' </summary>
        Public Overridable Sub UpdateDataToExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment) Implements IExternGUIControl.UpdateDataToExternalControl
            m_Args = a_parameters
            m_Env = a_env
            RaiseEvent UpdateDataToExternalControlFinished()
        End Sub

        Public Overridable Sub OperationCompleted(ByVal a_Result As AsyncOperationResult) Implements IExternGUIControl.OperationCompleted
        End Sub

        Public Function GetSnapshotBitmap() As Bitmap Implements IExternGUIControl.GetSnapshotBitmap
            Dim snapshot As New Bitmap(Math.Max(Width, 1), Math.Max(Height, 1))
            DrawToBitmap(snapshot, New Rectangle(0, 0, snapshot.Width, snapshot.Height))
            Return snapshot
        End Function

        ''' <summary>
        ''' Tells the DTM that the screen changed argument values.
        ''' </summary>
        Protected Sub RaiseUpdateDataEvent()
            RaiseEvent updateDataEvent(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
