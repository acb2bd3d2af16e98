' Lets the user copy unit settings from a connected device into HART unit arguments, driven as a
' step sequence by a progress bar. The constructor cuts three marker-delimited groups out of the
' function arguments: display units, HART default units, and HART units paired with the name of a
' display-unit communication item. In state 1 one of the first two groups is read from the device,
' and the read callbacks copy the incoming values into the matching HART unit arguments. State 2
' writes the HART group back. Device callbacks are moved onto the UI thread, and the
' transaction-finished handler re-enables Next after each step.
Imports MIDETRA.DTM.PrivateFunctions

Namespace Methods
Friend Class CHartUnits
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod

    ''' <summary>
    ''' Pairs a HART unit argument with the display-unit item name whose read value is copied into
    ''' it when the display group is selected.
    ''' </summary>
    Private Class C_GDC2HART
        Friend HARTUnit As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
        Friend CommItemDispUnit As String
    End Class

    Private Delegate Sub ErrorAsyncEvent(ByVal a_args As MIDETRA.DTM.PrivateFunctions.ICommunicationItemEventArgs)
    Private Delegate Sub ReadAsyncEvent(ByVal a_args As MIDETRA.DTM.PrivateFunctions.IReadItemEventArgs)
    Private Delegate Sub WriteAsyncEvent(ByVal a_args As MIDETRA.DTM.PrivateFunctions.ICommunicationItemEventArgs)

    Private TransGroupDisplay() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
    Private TransGroupDefault() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
    Private TransGroupHART() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument

    Private GDC2HART() As C_GDC2HART

    Private Test As C_GDC2HART

    ''' <summary>
    ''' Holds the last state StateChanged handled to the end; the early exits for a missing
    ''' connection leave it unchanged.
    ''' </summary>
    Private m_PreviousState As Integer = 0

    ''' <summary>
    ''' Set on entering state 1 and cleared by state 0 or by the cancel button.
    ''' </summary>
    Private m_method_active As Boolean = False
    Private m_Cancel As Boolean = False

    ''' <summary>
    ''' StateChanged returns at once until the constructor sets this, after the groups are built and
    ''' the translator has run.
    ''' </summary>
    Private m_ComponentsInitialized As Boolean = False

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Hinzufügen von Initialisierungen nach dem InitializeComponent()-Aufruf
        CParam_HartUnits.AppEnv = Me.AppEnvironment
        ' Argument 0 backs the selection combo; its value picks which group state 1 reads (0 for
        ' display units, 1 for default units).
        CParam_HartUnits.FuncArg = Me.FunctionArguments(0)
        CParam_HartUnits.ControlType = JALDETO.GUI.Controls.CParameterControl.e_ParamType.Combo
        CParam_HartUnits.Edit = "HARTUnits"
        CParam_HartUnits.Visible = True
        Me.Translator.RegisterCtrl(CParam_HartUnits)

        ' The counter is incremented before the marker test, so it stops one past the marker. With
        ' DISPLAY_UNITS_START at index 3, argpos becomes 4, which is the first entry copied.
        Dim argpos As Integer = 0
        For Each arg As MIDETRA.DTM.PrivateFunctions.IFunctionArgument In Me.FunctionArguments
            argpos = argpos + 1
            If (String.Compare(arg.Value, "DISPLAY_UNITS_START") = 0) Then
                Exit For
            End If
        Next
        Dim i As Integer = 0
        ' Do…Loop Until copies before it tests, so each START marker must be followed by at least
        ' one entry before its END marker. With START, A, B, END the group becomes {A, B}.
        Do
            ReDim Preserve TransGroupDisplay(i)
            TransGroupDisplay(i) = Me.FunctionArguments(argpos)
            argpos = argpos + 1
            i = i + 1
        Loop Until (String.Compare(Me.FunctionArguments(argpos).Value, "DISPLAY_UNITS_END") = 0)

        argpos = 0
        For Each arg As MIDETRA.DTM.PrivateFunctions.IFunctionArgument In Me.FunctionArguments
            argpos = argpos + 1
            If (String.Compare(arg.Value, "HART_DEFAULT_UNITS_START") = 0) Then
                Exit For
            End If
        Next
        i = 0
        Do
            ReDim Preserve TransGroupDefault(i)
            TransGroupDefault(i) = Me.FunctionArguments(argpos)
            argpos = argpos + 1
            i = i + 1
        Loop Until (String.Compare(Me.FunctionArguments(argpos).Value, "HART_DEFAULT_UNITS_END") = 0)

        argpos = 0
        For Each arg As MIDETRA.DTM.PrivateFunctions.IFunctionArgument In Me.FunctionArguments
            argpos = argpos + 1
            If (String.Compare(arg.Value, "HART_UNITS_START") = 0) Then
                Exit For
            End If
        Next
        ' The HART section is read as pairs: a unit argument followed by an argument whose Value
        ' names the display item. With START, U1, "X", U2, "Y", END this gives TransGroupHART {U1,
        ' U2} and mappings (U1,"X"), (U2,"Y").
        i = 0
        Do
            ReDim Preserve TransGroupHART(i)
            TransGroupHART(i) = Me.FunctionArguments(argpos)
            ReDim Preserve GDC2HART(i)
            GDC2HART(i) = New CHartUnits.C_GDC2HART
            GDC2HART(i).HARTUnit = Me.FunctionArguments(argpos)
            GDC2HART(i).CommItemDispUnit = Me.FunctionArguments(argpos + 1).Value
            ' Steps by two, so the END test only sees even offsets and END must follow a complete
            ' pair.
            argpos = argpos + 2
            i = i + 1
        Loop Until (String.Compare(Me.FunctionArguments(argpos).Value, "HART_UNITS_END") = 0)

        Me.Translator.AddDictionaryFile("GDCLibDictionary")
        Me.Translator.RegisterCtrl(CDisplayHART)
        Me.Translator.RegisterCtrl(CLoadDefaults)
        Me.Translator.RegisterCtrl(CPressNextToCopy)

        ' The registered controls are translated here, before the initialized flag is set.
        Me.Translator.RunTranslation(Me.AppEnvironment.Language)

        m_ComponentsInitialized = True

        Me.SetLanguage(a_env.Language)
        ' Turns the whole form off when no connection exists.
        SetGUIAccess()
    End Sub

    Protected Overrides Sub StateChanged(ByVal Sender As JALDETO.GUI.Controls.CJaldetoButton, ByVal NewState As Integer)
        If (m_ComponentsInitialized = False) Then
            Exit Sub
        End If

        ' Cancel stops all pending asynchronous transactions and closes the connection, then the
        ' new state is still handled below.
        If (Sender Is CJaldetoProgressBar1.CancelButton) Then
            m_Cancel = True
            m_method_active = False
            If (Not Me.ICommunication Is Nothing) Then
                Diagnostics.Trace.WriteLine("Abort all async - close connection |cancel")
                Me.ICommunication.abortAllAsync()
                Me.ICommunication.closeConnection()
            End If
        End If

        Diagnostics.Trace.WriteLine("Enter State " & Str(NewState))

        Select Case NewState
            ' State 0 shows the selection controls again and restores the start prompt.
            Case 0
                m_method_active = False

                CParam_HartUnits.Enabled = True

                CDisplayHART.Visible = True
                CLoadDefaults.Visible = True
                CParam_HartUnits.Visible = True
                CPressNextToCopy.TranslatorKey = "MSG_PressNextToStartCopy"
                Me.SetLanguage(Me.AppEnvironment.Language)
            Case 1
                m_method_active = True
                m_Cancel = False
                ' Without a connection the user is told, the state is reset to 0 and nothing is
                ' read.
                If (Me.ICommunication Is Nothing) Then
                    Me.AppEnvironment.ShowMessage(Me.Translator.GetEntry("MsgConnectionNotEstablished"), Me.Translator.GetEntry("CaptionNoConnection"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    Me.State = 0
                    Exit Sub
                End If
                ' Both navigation buttons stay disabled while transactions run; only Next is
                ' re-enabled by the transaction-finished handler.
                Me.CJaldetoProgressBar1.BackButton.Enabled = False
                Me.CJaldetoProgressBar1.NextButton.Enabled = False

                CDisplayHART.Visible = False
                CLoadDefaults.Visible = False
                CParam_HartUnits.Visible = False
                CPressNextToCopy.TranslatorKey = "MSG_WaitForTransaction"
                Me.SetLanguage(Me.AppEnvironment.Language)

                ' Any combo value other than 0 or 1 starts no read.
                Select Case CInt(CParam_HartUnits.Value)
                    Case (0)
                        ReadFromDevice(TransGroupDisplay)
                    Case (1)
                        ReadFromDevice(TransGroupDefault)
                End Select
            Case 2
                If (Me.ICommunication Is Nothing) Then
                    Me.AppEnvironment.ShowMessage(Me.Translator.GetEntry("MsgConnectionNotEstablished"), Me.Translator.GetEntry("CaptionNoConnection"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    Me.State = 0
                    Exit Sub
                End If
                Me.CJaldetoProgressBar1.BackButton.Enabled = False
                Me.CJaldetoProgressBar1.NextButton.Enabled = False

                ' The update-data event is raised before the write starts.
                RaiseUpdateDataEvent()

                CPressNextToCopy.TranslatorKey = "MSG_WaitForSaving"
                Me.SetLanguage(Me.AppEnvironment.Language)

                WriteToDevice(TransGroupHART)
        End Select

        m_PreviousState = NewState
        Exit Sub
    End Sub

    ''' <summary>
    ''' After the base update the language is applied again, so the texts follow the environment
    ''' language.
    ''' </summary>
    Public Overrides Sub UpdateDataToExternalControl(ByVal a_parameters() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.UpdateDataToExternalControl(a_parameters, a_env)
        Me.SetLanguage(a_env.Language)
    End Sub

    Public Overrides Sub UpdateDataFromExternalControl(ByVal a_parameters() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        ' The combo value is stored in argument 0 before the base call, so the base sees the
        ' current selection.
        Me.FunctionArguments(0).IntValue = CInt(CParam_HartUnits.Value)
        MyBase.UpdateDataFromExternalControl(a_parameters, a_env)
    End Sub

    ''' <summary>
    ''' The form is usable only while the environment has a communication object.
    ''' </summary>
    Private Sub SetGUIAccess()
        If (Me.AppEnvironment.Communication Is Nothing) Then
            'Form is active, but there is no connection
            Me.Enabled = False
            Return
        End If
        'Access allowed only if online
        Me.Enabled = True
    End Sub

    Private Sub CHartUnits_UpdateDataToExternalControlFinished() Handles MyBase.UpdateDataToExternalControlFinished
        'check for online state
        SetGUIAccess()
    End Sub

    Protected Overrides Sub ICommunication_ErrorAsyncEvent(ByVal a_args As MIDETRA.DTM.PrivateFunctions.ICommunicationItemEventArgs)

        ' Callbacks can come from another thread. They are re-posted through Invoke, so the
        ' handler then runs on the UI thread and the controls can be touched.
        If (Me.InvokeRequired = True) Then
            Dim args() As Object = {a_args}
            Me.Invoke(New ErrorAsyncEvent(AddressOf ICommunication_ErrorAsyncEvent), args)
            Return
        End If

        ' On any error all pending transactions are aborted and the connection is closed. Details
        ' are shown only when a response code came back, and exceptions are dropped so that the
        ' base handler in Finally always runs.
        Try
            If (Not Me.ICommunication Is Nothing) Then
                Me.ICommunication.abortAllAsync()
                Me.ICommunication.closeConnection()
            End If
            If (a_args.ResponseCode.Length > 0) Then
                Me.AppEnvironment.ShowMessage("Error reading/writing " & a_args.Item & vbCrLf & _
                                              "Response Code: " & a_args.ResponseCode(0).ToString & vbCrLf & _
                                              "Error Message: " & a_args.ResponseCodeText & vbCrLf & _
                                              "Error Class: " & a_args.ResponseCodeClass.ToString, _
                                              "Communication Error", _
                                              MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            End If

        Catch ex As Exception

        Finally
            MyBase.ICommunication_ErrorAsyncEvent(a_args)
        End Try
    End Sub

    Protected Overrides Sub ICommunication_ReadAsyncEvent(ByVal a_args As MIDETRA.DTM.PrivateFunctions.IReadItemEventArgs)

        If (Me.InvokeRequired = True) Then
            Dim args() As Object = {a_args}
            Me.Invoke(New ReadAsyncEvent(AddressOf ICommunication_ReadAsyncEvent), args)
            Return
        End If

        Try
            If (Not Me.ICommunication Is Nothing) Then
                ' For display units, every mapping whose item name equals the read item gets the
                ' value, with no early exit. For defaults, the read item is compared with the HART
                ' unit's own item name with "_32" replaced by "_37". For example, HARTUnit item
                ' "U_32" matches read item "U_37", and only the first match is set.
                Select Case (CParam_HartUnits.IntValue)
                    Case 0
                        For Each mapping As C_GDC2HART In Me.GDC2HART
                            If (a_args.Item = mapping.CommItemDispUnit) Then
                                mapping.HARTUnit.Value = a_args.Value
                            End If
                        Next
                    Case 1
                        For Each mapping As C_GDC2HART In Me.GDC2HART
                            If (a_args.Item = Replace(mapping.HARTUnit.CommunicationItem, "_32", "_37")) Then
                                mapping.HARTUnit.Value = a_args.Value
                                Exit For
                            End If
                        Next
                End Select
            End If
        Catch ex As Exception
        Finally
            MyBase.ICommunication_ReadAsyncEvent(a_args)
        End Try
    End Sub

    Protected Overrides Sub ICommunication_WriteAsyncEvent(ByVal a_args As MIDETRA.DTM.PrivateFunctions.ICommunicationItemEventArgs)
        ' Write results are only moved onto the UI thread and passed to the base handler.
        If (Me.InvokeRequired = True) Then
            Dim args() As Object = {a_args}
            Me.Invoke(New WriteAsyncEvent(AddressOf ICommunication_WriteAsyncEvent), args)
            Return
        End If

        Try
        Finally
            MyBase.ICommunication_WriteAsyncEvent(a_args)
        End Try
    End Sub

    ''' <summary>
    ''' When a step's transactions end, Next is enabled and the prompt moves on: after the read it
    ''' asks the user to adopt the units, and after the write it asks the user to finish.
    ''' </summary>
    Private Sub CHartUnits_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished
        Select Case (Me.CJaldetoProgressBar1.State)
            Case 1
                Me.CJaldetoProgressBar1.NextButton.Enabled = True
                CPressNextToCopy.TranslatorKey = "MSG_AdoptHartUnits"
                Me.SetLanguage(Me.AppEnvironment.Language)
                Diagnostics.Trace.WriteLine(Translator.GetEntry("MSG_AdoptHartUnits"))
            Case 2
                Me.CJaldetoProgressBar1.NextButton.Enabled = True
                CPressNextToCopy.TranslatorKey = "MSG_FinishAdaptation"
                Me.SetLanguage(Me.AppEnvironment.Language)
                Diagnostics.Trace.WriteLine(Translator.GetEntry("MSG_FinishAdaptation"))
        End Select
    End Sub

End Class
End Namespace
