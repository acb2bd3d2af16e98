' Hosts a trend viewer for the measured values that are available on the connected device, and
' rebuilds it when the device's selector arguments change. The constructor reads the selector
' arguments found between the SELECTOR_START and SELECTOR_END markers, keeps a snapshot of their
' integer values, and filters the arguments down to valid measured values. It then starts a device
' read of the selectors. When communication transactions finish, the snapshot is compared against
' the current selector values, and the viewer is rebuilt from the latest parameters if they
' differ. The viewer stays disabled until that first readout completes, and Close asks before
' cancelling while it is still pending.
Imports GDC.Tools
Imports System.Windows.Forms

Public Class CGDCTrendValues2
    Inherits JALDETO.GUI.CJaldetoAuxPrivateGUIComm

    Private m_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
    Private m_ValidArgs() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
    Private m_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment
    Private m_JALDETOTrendValues As JALDETO.TrendViewer.CTrendViewer
    ''' <summary>
    ''' Pairs each valid argument with its index in the full parameter array, so the update methods
    ''' can pick the matching entries out of a full-length parameter list.
    ''' </summary>
    Private m_InitialArgsList() As CGdcMVUtils.StartArgs
    ''' <summary>
    ''' Holds the selector argument objects themselves, not copies of their values, so
    ''' SelectorChanged reads their current IntValue.
    ''' </summary>
    Private m_Selectors As New Collection
    Private m_Initial_Selectors_readout_finished As Boolean = False
    ''' <summary>
    ''' Snapshot of the selector IntValues taken at the last (re)build, in the same order as
    ''' m_Selectors.
    ''' </summary>
    Private m_SelectorArray() As Integer

    ''' <summary>
    ''' Last full parameter array passed to UpdateDataToExternalControl; the rebuild in
    ''' CGDCTrendValues2_CommTransactionsFinished filters it instead of the constructor arguments.
    ''' </summary>
    Private m_parameters() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument

    Private m_privateDialogsAllowed As Boolean = False

    Public Sub New(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)
        InitializeComponent()
        Me.m_args = a_args
        Me.m_env = a_env
        ' Must run before Close can be called, because Close branches on m_privateDialogsAllowed.
        SetPrivateDialogBehaviour()

        ' Dictionary
        Translator.AddDictionaryFile("GDCLibDictionary")

        ' Instanz einer Klasse um Dictionary auf der GUI noch während der Laufzeit
        ' ändern zu können.
        Translator.RunTranslation(a_env.Language)

        ' sprache ändern über _Dictionary.xml
        SetLanguage(a_env.Language)

        ' Read all Selector Args
        Dim i As Integer
        If CGdcMVUtils.ListAvailable(Me.m_args, "SELECTOR_START") Then
            ' Only the arguments strictly between the two markers are taken; the markers
            ' themselves are excluded.
            For i = CGdcMVUtils.ArgIndex(Me.m_args, "SELECTOR_START") + 1 To CGdcMVUtils.ArgIndex(m_args, "SELECTOR_END") - 1
                m_Selectors.Add(Me.m_args(i))
            Next
        End If

        ' Create array of Integer Values for comparison
        i = 0
        ' With no selectors this is ReDim (0 To -1), an empty array, and SelectorChanged then
        ' reports no change.
        ReDim m_SelectorArray(0 To m_Selectors.Count - 1)
        For Each Selector As MIDETRA.DTM.PrivateFunctions.IFunctionArgument In m_Selectors
            m_SelectorArray(i) = Selector.IntValue
            i = i + 1
        Next

        ' Check, whether each MV is available in the current device
        m_InitialArgsList = CGdcMVUtils.ValidMeasuredValues(a_args, a_env, Translator)

        ReDim m_ValidArgs(0 To m_InitialArgsList.Length - 1)
        For i = 0 To m_InitialArgsList.Length - 1
            m_ValidArgs(i) = m_InitialArgsList(i).ValidArg
        Next

        ' The viewer receives only the filtered valid arguments, not the full argument list.
        m_JALDETOTrendValues = New JALDETO.TrendViewer.CTrendViewer(m_ValidArgs, m_env)
        AddHandler m_JALDETOTrendValues.updateDataEvent, AddressOf Me.OnUpdateDataEvent

        MyBase.Controls.Add(m_JALDETOTrendValues)
        m_JALDETOTrendValues.Dock = DockStyle.Fill
        ' Still False at this point, so the viewer stays disabled until
        ' CGDCTrendValues2_CommTransactionsFinished runs for the first time.
        m_JALDETOTrendValues.Enabled = m_Initial_Selectors_readout_finished

        ' Starts the device read whose completion raises CommTransactionsFinished.
        ReadFromDevice(m_Selectors.Cast(Of MIDETRA.DTM.PrivateFunctions.IFunctionArgument)().ToArray())
    End Sub

    Public Overrides ReadOnly Property ExternControl() As System.Windows.Forms.Control
        Get
            Return Me
        End Get
    End Property

    Public Event OpenDTMFunctionNodeRequestedEvent As MIDETRA.DTM.PrivateFunctions.OpenDTMFunctionNodeRequestedEventHandler

    Public Event ReadWriteRequestedEvent As MIDETRA.DTM.PrivateFunctions.ReadWriteRequestedEventHandler

    ' Event zur Aktualisierung der ExternControl Daten
    Public Event updateDataEvent As MIDETRA.DTM.PrivateFunctions.UpdateDataEventHandler

    Public Overrides Sub OperationCompleted(ByVal a_Result As MIDETRA.DTM.PrivateFunctions.AsyncOperationResult)
        MyBase.OperationCompleted(a_Result)
    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        If Not (Me.m_JALDETOTrendValues Is Nothing) Then
            Me.m_JALDETOTrendValues.SetLanguage(a_strLanguage)
        End If
    End Sub

    ' Änderungen aus den DTM-Funktionen werden an das extern control
    Public Overrides Sub UpdateDataFromExternalControl(ByVal a_parameters() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.UpdateDataFromExternalControl(a_parameters, a_env)

        ' The lengths differ only if m_ValidArgs was rebuilt without m_InitialArgsList; when they
        ' match, each viewer slot i is refilled from the full array at the stored ArgIndex, e.g.
        ' ArgIndex 7 maps a_parameters(7) to slot i.
        If m_ValidArgs.Length = m_InitialArgsList.Length Then
            For i As Integer = 0 To m_ValidArgs.Length - 1
                m_ValidArgs(i) = a_parameters(m_InitialArgsList(i).ArgIndex)
            Next
        End If

        m_JALDETOTrendValues.UpdateDataFromExternalControl(m_ValidArgs, Me.m_env)

    End Sub

    ' Änderungen aus den internen Grid's werden an die DTM-Funktionen zurückgegeben. 
    ' Diese schiben die Paramaters zur Device.
    Public Overrides Sub UpdateDataToExternalControl(ByVal a_parameters() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.UpdateDataToExternalControl(a_parameters, a_env)
        ' Kept so that a later selector change can recompute which measured values are valid.
        m_parameters = a_parameters

        If m_ValidArgs.Length = m_InitialArgsList.Length Then
            For i As Integer = 0 To m_ValidArgs.Length - 1
                m_ValidArgs(i) = a_parameters(m_InitialArgsList(i).ArgIndex)
            Next
        End If

        m_JALDETOTrendValues.UpdateDataToExternalControl(m_ValidArgs, Me.m_env)

    End Sub

    ' Anfrage, ob das Control geschlossen weden kann. -> Wird auch genutzt, um Eingaben noch 
    ' vor dem Schließen an das Extern Control weiterzugeben.
    ' -> Kann das "Close’" eines Untercontrols durch Return False aufgehalten werden, 
    ' kann eine Fehlermeldung angezeigt werden.
    Public Overrides Function Close() As Boolean
        ' Confirmation is asked only when private dialogs are allowed and the initial selector
        ' readout has not finished yet; otherwise the connection is closed directly.
        If (m_privateDialogsAllowed) And (Not m_Initial_Selectors_readout_finished) Then
            Select Case Me.AppEnvironment.ShowMessage(Me.Translator.GetEntry("MSG_Initializing_Cancel"), Me.Translator.GetEntry("MSG_Initializing"), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Case System.Windows.Forms.DialogResult.Yes
                    If Me.ICommunication IsNot Nothing Then Me.ICommunication.closeConnection()
                    ' If the viewer refuses to close, the error is shown and False is returned,
                    ' which keeps this control open even though its connection is already closed.
                    If Not Me.m_JALDETOTrendValues.Close() Then
                        m_env.ShowMessage(Me.Translator.GetEntry("MSG_CannotCloseMVControl"), Me.Translator.GetEntry("CAP_CannotCloseControl"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        System.Diagnostics.Trace.WriteLine("Measured Values close 'False'")
                        Return False
                    Else
                        Return MyBase.Close()
                    End If
                Case Else
                    Return False
            End Select
        Else
            If Me.ICommunication IsNot Nothing Then Me.ICommunication.closeConnection()
            Return MyBase.Close()
        End If
    End Function

    ''' <summary>
    ''' Copies the collection into an array to index it, then compares position by position; e.g.
    ''' previous {1,3} and current {1,4} return True at index 1. It expects Prev_Selectors to have
    ''' at least as many entries as the collection.
    ''' </summary>
    Private Function SelectorChanged(ByRef Prev_Selectors() As Integer, ByRef Curr_Selectors As Collection) As Boolean
        Dim arr(0 To Curr_Selectors.Count - 1) As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Dim i As Integer = 0
        For Each Selector As MIDETRA.DTM.PrivateFunctions.IFunctionArgument In Curr_Selectors
            arr(i) = Selector
            i = i + 1
        Next
        For i = 0 To Curr_Selectors.Count - 1
            If arr(i).IntValue <> Prev_Selectors(i) Then Return True
        Next
        Return False
    End Function

    ' Private Dialogs or Device communication selected.
    Private Sub SetPrivateDialogBehaviour()
        If Me.AppEnvironment.PrivateDialogEnabled = True Then
            m_privateDialogsAllowed = True
        Else
            m_privateDialogsAllowed = False
        End If
    End Sub

    ' Durchreichern des updateDataEvents
    Public Sub OnUpdateDataEvent(ByVal sender As Object, ByVal a_args As System.EventArgs)
        ' Re-raises the viewer's event with Me as sender, so listeners see this control and not
        ' the inner viewer.
        RaiseEvent updateDataEvent(Me, New System.EventArgs)
    End Sub

    ' Private Eventhandler
    Private Sub CGDCTrendValues2_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished

        ' A change means different measured values may now be valid, so the viewer has to be
        ' rebuilt instead of just updated.
        If Me.SelectorChanged(m_SelectorArray, m_Selectors) Then

            ' Update m_InitialArgsList, m_ValidArgs and m_JALDETOTrendValues

            Dim i As Integer

            ' Check, whether each MV is available in the current device
            m_InitialArgsList = CGdcMVUtils.ValidMeasuredValues(m_parameters, m_env, Translator)

            ReDim m_ValidArgs(0 To m_InitialArgsList.Length - 1)
            For i = 0 To m_InitialArgsList.Length - 1
                m_ValidArgs(i) = m_InitialArgsList(i).ValidArg
            Next

            ' The old viewer is detached, unhooked and disposed before the new one is created, so
            ' its events no longer reach OnUpdateDataEvent.
            MyBase.Controls.Remove(m_JALDETOTrendValues)
            RemoveHandler m_JALDETOTrendValues.updateDataEvent, AddressOf Me.OnUpdateDataEvent
            m_JALDETOTrendValues.Dispose()

            m_JALDETOTrendValues = New JALDETO.TrendViewer.CTrendViewer(m_ValidArgs, m_env)
            AddHandler m_JALDETOTrendValues.updateDataEvent, AddressOf Me.OnUpdateDataEvent

            MyBase.Controls.Add(m_JALDETOTrendValues)

            m_JALDETOTrendValues.Dock = DockStyle.Fill
            i = 0
            ' The snapshot is refreshed only after a rebuild, so later comparisons are made
            ' against the selector values that the current viewer was built from.
            ReDim m_SelectorArray(0 To m_Selectors.Count - 1)
            For Each Selector As MIDETRA.DTM.PrivateFunctions.IFunctionArgument In m_Selectors
                m_SelectorArray(i) = Selector.IntValue
                i = i + 1
            Next

        End If

        ' Enable Controls if initial Selectors readout is finished:
        If Not m_Initial_Selectors_readout_finished Then
            ' Runs only once, after the first finished transaction; later transactions only check
            ' for selector changes.
            Me.m_JALDETOTrendValues.Enabled = True
            m_Initial_Selectors_readout_finished = True
        End If
    End Sub

End Class
