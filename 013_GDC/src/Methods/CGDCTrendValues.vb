' Adapts a trend viewer to IExternGUIControl, giving it only the function arguments that
' CGdcMVUtils.ValidMeasuredValues accepts. The constructor records which positions in the host's
' argument list qualify, and both UpdateData methods use those positions to rebuild the compact
' array before handing it on. The CTrendViewer is created on the first read of ExternControl, and
' that read must happen before Close or the UpdateData calls, which dereference it. Data-changed
' events from the viewer are passed to the host as this wrapper's updateDataEvent.
Imports MIDETRA.DTM.PrivateFunctions
Imports JALDETO.TrendViewer
Imports System.Windows.Forms

Namespace Methods
Class CGDCTrendValues
    Implements IExternGUIControl

    Private m_JALDETOTrendValues As CTrendViewer
    Private m_env As IAppEnvironment
    ''' <summary>
    ''' Each record pairs the argument found at construction with the index it occupies in later
    ''' full parameter lists.
    ''' </summary>
    Private m_InitialArgsList() As GDC.Tools.CGdcMVUtils.StartArgs
    Private m_ValidArgs() As IFunctionArgument
    Private m_Translator As JALDETO.GUI.CJaldetoPrivateGUITranslator

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        m_env = a_env
        m_Translator = New JALDETO.GUI.CJaldetoPrivateGUITranslator(m_env, "GDCLibDictionary", False)
        m_Translator.RunTranslation(m_env.Language)
        Call SetLanguage(m_env.Language)

        m_InitialArgsList = GDC.Tools.CGdcMVUtils.ValidMeasuredValues(a_args, a_env, m_Translator)
        ' One compact slot per qualifying argument; an empty result yields an empty array through
        ' ReDim to -1.
        ReDim m_ValidArgs(m_InitialArgsList.Length - 1)
        For i As Integer = 0 To m_InitialArgsList.Length - 1
            m_ValidArgs(i) = m_InitialArgsList(i).ValidArg
        Next
    End Sub

    Public Function GetSnapshotBitmap() As System.Drawing.Bitmap Implements IExternGUIControl.GetSnapshotBitmap
        ' No snapshot is produced, so callers receive Nothing.
        Return Nothing
    End Function

    Public Function Close() As Boolean Implements IExternGUIControl.Close
        ' Returns the viewer's own Close result and shows a translated error box when it refuses.
        ' A NullReferenceException results if ExternControl was never read.
        If Not m_JALDETOTrendValues.Close() Then
            m_env.ShowMessage( _
                        m_Translator.GetEntry("MSG_CannotCloseMVControl"), _
                        m_Translator.GetEntry("CAP_CannotCloseControl"), _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Error, _
                        MessageBoxDefaultButton.Button1)
            Trace.WriteLine("Trend Values close 'True'")
            Close = False
        Else
            Trace.WriteLine("Trend Values close 'False'")
            Close = True
        End If
    End Function

    Public ReadOnly Property ExternControl() As System.Windows.Forms.Control Implements IExternGUIControl.ExternControl
        Get
            ' Lazy creation means the event handler is attached exactly once, and every later read
            ' returns the same viewer.
            If m_JALDETOTrendValues Is Nothing Then
                m_JALDETOTrendValues = New CTrendViewer(m_ValidArgs, m_env)
                ' The viewer must convert to CJaldetoAuxPrivateGUI here, otherwise CType throws
                ' InvalidCastException.
                AddHandler CType(m_JALDETOTrendValues, JALDETO.GUI.CJaldetoAuxPrivateGUI).updateDataEvent, AddressOf OnUpdateDataEvent
            End If
            ExternControl = m_JALDETOTrendValues
        End Get
    End Property

    Public Property Locked() As Boolean Implements IExternGUIControl.Locked
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Sub SetLanguage(ByVal a_strLanguage As String) Implements IExternGUIControl.SetLanguage
        ' This is a no-op until the viewer exists, so the call made during construction has no
        ' effect on it.
        If Not m_JALDETOTrendValues Is Nothing Then
            m_JALDETOTrendValues.SetLanguage(a_strLanguage)
        End If
    End Sub

    Public Event updateDataEvent As UpdateDataEventHandler Implements IExternGUIControl.updateDataEvent
    Public Event OpenDTMFunctionNodeRequestedEvent As OpenDTMFunctionNodeRequestedEventHandler Implements IExternGUIControl.OpenDTMFunctionNodeRequestedEvent
    Public Event ReadWriteRequestedEvent As ReadWriteRequestedEventHandler Implements IExternGUIControl.ReadWriteRequestedEvent

    Public Sub UpdateDataFromExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment) Implements IExternGUIControl.UpdateDataFromExternalControl
        ' Slot i is refilled from a_parameters at the ArgIndex recorded for it. For example, if
        ' the records hold ArgIndex 2 and 5, a five-element list throws IndexOutOfRangeException,
        ' because index 5 needs at least six entries.
        If m_ValidArgs.Length = m_InitialArgsList.Length Then
            For i As Integer = 0 To m_ValidArgs.Length - 1
                m_ValidArgs(i) = a_parameters(m_InitialArgsList(i).ArgIndex)
            Next
        End If

        ' The same array instance is reused, and the viewer reads the refreshed values from it.
        m_JALDETOTrendValues.UpdateDataFromExternalControl(m_ValidArgs, m_env)
    End Sub

    Public Sub UpdateDataToExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As IAppEnvironment) Implements IExternGUIControl.UpdateDataToExternalControl
        ' Same remapping as the other UpdateData method.
        If m_ValidArgs.Length = m_InitialArgsList.Length Then
            For i As Integer = 0 To m_ValidArgs.Length - 1
                m_ValidArgs(i) = a_parameters(m_InitialArgsList(i).ArgIndex)
            Next
        End If

        ' The chart must convert to CJaldetoAuxPrivateGUIComm, or CType throws
        ' InvalidCastException.
        CType(m_JALDETOTrendValues, JALDETO.GUI.CJaldetoAuxPrivateGUIComm).UpdateDataToExternalControl(m_ValidArgs, m_env)
    End Sub

    Public ReadOnly Property PerformResize() As Boolean Implements IExternGUIControl.PerformResize
        Get
            Return True
        End Get
    End Property

    Public Sub OnUpdateDataEvent(ByVal sender As Object, ByVal a_args As EventArgs)
        ' The host sees this wrapper as sender with fresh empty arguments, and the viewer's
        ' original event data is dropped.
        RaiseEvent updateDataEvent(Me, New EventArgs())
    End Sub

    Public Sub OperationCompleted(ByVal a_Result As AsyncOperationResult) Implements IExternGUIControl.OperationCompleted
        Throw New NotImplementedException
    End Sub

End Class
End Namespace
