' Wraps a measured-values control so the host can drive it through IExternGUIControl while the
' control only sees a chosen subset of the function arguments. The constructor sets up a
' translator and asks CGdcMVUtils.ValidMeasuredValues which arguments qualify. It keeps each
' StartArgs record so that its ArgIndex can later pick the same argument out of a fresh full list.
' The inner CMeasurementValue is built lazily on the first read of ExternControl, so that read
' must come before Close or either UpdateData method. Update events from the inner control reach
' the host as this object's own updateDataEvent.
Option Strict Off
Option Explicit On

Imports MIDETRA.DTM.PrivateFunctions
Imports JALDETO.UIXControls
Imports JALDETO.Methods
Imports System.Windows.Forms
Imports System.Diagnostics
Imports MIDETRA.DTM.Images

Namespace Methods
Class CGDCMeasuredValues
    Implements IExternGUIControl

    Private m_JALDETOMeasuredValues As CMeasurementValue
    Private m_env As IAppEnvironment
    ''' <summary>
    ''' One record per qualifying argument: ValidArg is its value at construction, and ArgIndex is
    ''' the position used to index the full list passed to the UpdateData methods.
    ''' </summary>
    Private m_InitialArgsList() As GDC.Tools.CGdcMVUtils.StartArgs
    ''' <summary>
    ''' Compact array handed to the inner control, matched slot by slot with m_InitialArgsList.
    ''' </summary>
    Private m_ValidArgs() As IFunctionArgument
    Private m_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        m_env = a_env
        ' The translator over GDCLibDictionary supplies the localized message and caption that
        ' Close shows.
        m_Translator = New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env, "GDCLibDictionary", False)
        m_Translator.RunTranslation(a_env.Language)
        Call SetLanguage(a_env.Language)

        m_InitialArgsList = GDC.Tools.CGdcMVUtils.ValidMeasuredValues(a_args, a_env, m_Translator)
        ' Sized to match m_InitialArgsList; with zero qualifying arguments, ReDim to -1 gives an
        ' empty array rather than an error.
        ReDim m_ValidArgs(m_InitialArgsList.Length - 1)
        For i As Integer = 0 To m_InitialArgsList.Length - 1
            m_ValidArgs(i) = m_InitialArgsList(i).ValidArg
        Next
    End Sub

    Public Function Close() As Boolean Implements IExternGUIControl.Close
        ' Passes on the inner control's own Close result, and first shows a localized error box if
        ' it refuses. This throws NullReferenceException if ExternControl was never read, because
        ' the control is only created there.
        If Not m_JALDETOMeasuredValues.Close() Then
            m_env.ShowMessage( _
                        m_Translator.GetEntry("MSG_CannotCloseMVControl"), _
                        m_Translator.GetEntry("CAP_CannotCloseControl"), _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Error, _
                        MessageBoxDefaultButton.Button1)
            Trace.WriteLine("Measured Values close 'True'")
            Close = False
        Else
            Trace.WriteLine("Measured Values close 'False'")
            Close = True
        End If
    End Function

    Public ReadOnly Property ExternControl() As System.Windows.Forms.Control Implements IExternGUIControl.ExternControl
        Get
            ' Created once on first access, so the handler below is attached only once and later
            ' reads return the same instance.
            If m_JALDETOMeasuredValues Is Nothing Then
                m_JALDETOMeasuredValues = New CMeasurementValue(m_ValidArgs, m_env)
                ' The control must convert to CJaldetoAuxPrivateGUI here, or CType throws
                ' InvalidCastException.
                AddHandler CType(m_JALDETOMeasuredValues, JALDETO.GUI.CJaldetoAuxPrivateGUI).updateDataEvent, AddressOf OnUpdateDataEvent
            End If
            ExternControl = m_JALDETOMeasuredValues
        End Get
    End Property

    Public Property Locked() As Boolean Implements IExternGUIControl.Locked
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Sub SetLanguage(ByVal a_strLanguage As String) Implements IExternGUIControl.SetLanguage
        ' Before ExternControl creates the control this does nothing, which includes the call made
        ' from the constructor.
        If Not m_JALDETOMeasuredValues Is Nothing Then
            m_JALDETOMeasuredValues.SetLanguage(a_strLanguage)
        End If
    End Sub

    Public Event updateDataEvent As UpdateDataEventHandler Implements IExternGUIControl.updateDataEvent
    Public Event OpenDTMFunctionNodeRequestedEvent As OpenDTMFunctionNodeRequestedEventHandler Implements IExternGUIControl.OpenDTMFunctionNodeRequestedEvent
    Public Event ReadWriteRequestedEvent As ReadWriteRequestedEventHandler Implements IExternGUIControl.ReadWriteRequestedEvent

    Public Sub UpdateDataFromExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment) Implements IExternGUIControl.UpdateDataFromExternalControl
        ' Remaps the host's full list into the compact array, where slot i takes the entry of
        ' a_parameters at that slot's ArgIndex. For example, records with ArgIndex 3 and 7 fill
        ' slot 0 from a_parameters(3) and slot 1 from a_parameters(7). If a_parameters is shorter
        ' than the largest ArgIndex plus one, IndexOutOfRangeException is thrown.
        If m_ValidArgs.Length = m_InitialArgsList.Length Then
            For i As Integer = 0 To m_ValidArgs.Length - 1
                m_ValidArgs(i) = a_parameters(m_InitialArgsList(i).ArgIndex)
            Next
        End If

        ' The same array instance is passed on every call, so the control receives it with the
        ' entries just refreshed.
        m_JALDETOMeasuredValues.UpdateDataFromExternalControl(m_ValidArgs, m_env)
    End Sub

    Public Sub UpdateDataToExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment) Implements IExternGUIControl.UpdateDataToExternalControl
        ' Same remapping as UpdateDataFromExternalControl, done before the data is pushed to the
        ' control.
        If m_ValidArgs.Length = m_InitialArgsList.Length Then
            For i As Integer = 0 To m_ValidArgs.Length - 1
                m_ValidArgs(i) = a_parameters(m_InitialArgsList(i).ArgIndex)
            Next
        End If

        m_JALDETOMeasuredValues.UpdateDataToExternalControl(m_ValidArgs, m_env)
    End Sub

    Public ReadOnly Property PerformResize() As Boolean Implements IExternGUIControl.PerformResize
        Get
            Return True
        End Get
    End Property

    Public Sub OnUpdateDataEvent(ByVal sender As Object, ByVal a_args As EventArgs)
        ' Re-raised with this wrapper as sender and a new empty EventArgs, so host listeners never
        ' see the inner control's sender or arguments.
        RaiseEvent updateDataEvent(Me, New EventArgs())
    End Sub

    Public Sub OperationCompleted(ByVal a_Result As AsyncOperationResult) Implements IExternGUIControl.OperationCompleted
        Throw New NotImplementedException
    End Sub

#Region "IExternGUIForm Members"

    Public Function GetSnapshotBitmap() As System.Drawing.Bitmap Implements IExternGUIControl.GetSnapshotBitmap
        Throw New NotImplementedException
    End Function

#End Region

End Class
End Namespace
