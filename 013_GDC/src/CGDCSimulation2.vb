' Turns a flat array of function arguments into a panel of simulation controls, one for each
' simulation value whose selector dependencies are met, and writes the chosen value to the device
' on request. The constructor finds marker-delimited sections (selectors, simulation values, SJ
' parameters) by searching argument values. It takes a snapshot of the selector values, builds the
' controls and starts a device read. A button press asks for confirmation, locks the controls and
' writes that value's SimCmd argument. CommTransactionsFinished then either repeats the write in
' continuous mode or restores the controls and closes the connection. The same handler rebuilds
' the controls when a selector no longer matches the snapshot, and enables the buttons after the
' first completion.
Imports MIDETRA.DTM.PrivateFunctions
Imports JALDETO.GUI.Controls
Imports JALDETO.GUI
Imports GDC.GUI.Controls

''' <summary>
''' This calculator can handle 3 parameter templates
''' <list type="">
''' <listheader>template 1</listheader>
''' <item>Name</item> 
''' <item>User defined caption to be displayed</item>
''' <item>selector</item> 
''' <item>(primary) parameter to be changed (value)</item> 
''' 
''' <listheader>template 2</listheader>
''' <item>Name</item> 
''' <item>User defined caption to be displayed</item> 
''' <item>parameter to be changed (value)</item> 
''' <item>(primary) parameter to be changed (Edit) optional *)</item> 
''' <item>parameter to be changed (ConvFac) optional *)</item> 
''' *) the parameters edit and convfac are optimal both are switching together, if you 
''' specify edit you must also specify convfac.
''' <listheader>template 3</listheader>
''' the general case
''' <item>Name</item> 
''' <item>User defined caption to be displayed</item> 
''' <item>selector</item> 
''' <item>(primary) parameter to be changed (value)</item> 
''' <item>(secondary) parameter to be changed (Edit) optional*</item> 
''' <item>2nd(secondary) parameter to be changed (value) optional *</item> 
''' </list>
''' </summary>
''' ***********************************************************************************
''' IMPORTANT
''' ***********************************************************************************
''' The following must be entered in the DTM in order to have access to this Addin
''' 1.  The function call definition in tableto link this Add-in to an object in the DTM ("link_func_table"):
'''     function name: call CGDCSimulation2
'''     class: 1023
'''     Stered procedure: GDC_SAL2KDB
''' 2.  A table "ListTypeGDCLib" must contain entries with the content "CGDCSimulation2" and "1023".  Depending
'''     on this table Visibility is determined if several ale functions are used in the function call parameters
'''     of element_type objects
''' ***********************************************************************************
Partial Friend Class CGDCSimulation2
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod
    ''' <summary>
    ''' Vertical gap in pixels added below each simulation control before the next one is placed.
    ''' </summary>
    Const SV_PARAM_DIST = 5

    ''' <summary>
    ''' Offset of the argument whose ID holds the parameter ID, counted from the index just after
    ''' SIM_VALUE_START. The SV_ offsets below use the same base, giving the layout value, caption,
    ''' class, edit, conversion factor, simulation command, simulation mode.
    ''' </summary>
    Private Const SELECTOR_ID = 0
    Private Const SELECTOR_VALUE = 1
    Private Const SV_VALUE_OFFSET = 0
    Private Const SV_USER_DEFINED_CAPTION_OFFSET = 1
    Private Const SV_SIM_CMD_OFFSET = 5
    Private Const SV_SIM_MODE_OFFSET = 6
    Private Const SV_CLASS_OFFSET = 2
    Private Const SV_EDIT_OFFSET = 3

    Private Const SV_CONV_FACTOR_OFFSET = 4
 
    ''' <summary>
    ''' Kept so the controls can be rebuilt with the same environment after a selector change.
    ''' </summary>
    Private m_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment
    ''' <summary>
    ''' Arguments between SJ_PARAM_START and SJ_PARAM_END, collected in order and then copied into
    ''' m_SJ_Param_Args, because ReadFromDevice takes an array.
    ''' </summary>
    Private m_SJ_Param_Args_Col As New Collection
    Private m_SJ_Param_Args() As IFunctionArgument
    Private m_Selector_Args() As IFunctionArgument
    ''' <summary>
    ''' Selector arguments between SELECTOR_START and SELECTOR_END; their current IntValue is
    ''' compared with m_SelectorArray to detect a change.
    ''' </summary>
    Private m_Selectors As New Collection
    ''' <summary>
    ''' Snapshot of the selector IntValues, index-aligned with m_Selectors; taken again after every
    ''' rebuild.
    ''' </summary>
    Private m_SelectorArray() As Integer
    ''' <summary>
    ''' ParamType entries for the simulation values that passed their dependencies;
    ''' m_SimulationCtrls holds one control per entry, in the same order.
    ''' </summary>
    Private m_SimulationValues As Collection
    Private m_SimulationCtrls() As CSimulationParamControl
    ''' <summary>
    ''' True while a continuous simulation runs; each finished transaction then writes the command
    ''' again.
    ''' </summary>
    Private m_simulation_Continuously As Boolean = False
    ''' <summary>
    ''' Control whose simulation was started last; its SimCmd is sent again in continuous mode, and
    ''' its controls are restored when the run ends.
    ''' </summary>
    Dim m_SimValue As CSimulationParamControl

    ''' <summary>
    ''' Keeps SetLanguage from walking m_SimulationCtrls before the constructor has built it.
    ''' </summary>
    Dim m_ComponentsInitialized As Boolean = False
    ''' <summary>
    ''' Latest arguments passed to UpdateDataToExternalControl; used to recompute the simulation
    ''' values when the selectors change.
    ''' </summary>
    Dim m_parameters() As IFunctionArgument
    ''' <summary>
    ''' One simulation value as decoded by NewSimValue. ArgsID is the index of its value argument in
    ''' the argument array, and it is 0 when decoding failed.
    ''' </summary>
    Private Structure ParamType
        Private myUserDefinedCaption As String
        Private myParamID As Integer
        Private myArgsID As Integer
        Private myParamClass As String
        Private myEdit As String
        Private myConvFactor As String
        Private mySimCmd As IFunctionArgument
        Private myContinuously As Boolean

        Friend Property UserDefinedCaption() As String
            Get
                Return myUserDefinedCaption
            End Get
            Set(ByVal value As String)
                myUserDefinedCaption = value
            End Set
        End Property

        Friend Property continuously() As Boolean
            Get
                Return myContinuously
            End Get
            Set(ByVal value As Boolean)
                myContinuously = value
            End Set
        End Property

        Friend Property ParamID() As Integer
            Get
                Return myParamID
            End Get
            Set(ByVal value As Integer)
                myParamID = value
            End Set
        End Property

        Friend Property ArgsID() As Integer
            Get
                Return myArgsID
            End Get
            Set(ByVal value As Integer)
                myArgsID = value
            End Set
        End Property

        Friend Property SimCmd() As IFunctionArgument
            Get
                Return mySimCmd
            End Get
            Set(ByVal value As IFunctionArgument)
                mySimCmd = value
            End Set
        End Property
    End Structure

    Public Sub New(ByVal a_args() As IFunctionArgument, _
                   ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        m_env = a_env

        ' The order of steps matters: DependentSimValues reads m_Selectors, so the selectors are
        ' collected first; the controls must exist before SetLanguage; the device read comes last.
        Call SetPrivateDialogBehaviour()


        Translator.AddDictionaryFile("GDCLibDictionary")
        Translator.AddDictionaryFile("DTMDataModel")
        Translator.RunTranslation(AppEnvironment.Language)

        'Generating a List of Selectors
        Dim i As Integer
        ' Arguments strictly between the SELECTOR_START and SELECTOR_END markers are selectors,
        ' e.g. markers at 4 and 7 give arguments 5 and 6.
        If (ListAvailable("SELECTOR_START")) Then
            For i = ArgIndex(FunctionArguments, "SELECTOR_START") + 1 To ArgIndex(FunctionArguments, "SELECTOR_END") - 1
                m_Selectors.Add(FunctionArguments(i))
            Next
        End If

        i = 0
        ' This list array is used to identify changes in list, it is an array of "hart selector values"
        ReDim m_SelectorArray(m_Selectors.Count - 1)
        ReDim m_Selector_Args(m_Selectors.Count - 1)

        Dim m_Selector As IFunctionArgument
        For Each m_Selector In m_Selectors
            m_SelectorArray(i) = m_Selector.IntValue
            m_Selector_Args(i) = m_Selector
            i = i + 1
        Next
        ' Must follow the selector collection, since dependencies are evaluated against
        ' m_Selectors.
        m_SimulationValues = DependentSimValues(FunctionArguments, a_env)

        '-> GUI generation for additional and corrector method parameters
        Call Me.InitializeGUI(m_SimulationValues)
        CJaldetoProgressBar1.Visible = False


        ' Set only after the controls exist, so the SetLanguage call that follows also translates
        ' their captions.
        m_ComponentsInitialized = True

        Call Me.SetLanguage(a_env.Language)

        If (ListAvailable("SJ_PARAM_START")) Then
            For i = ArgIndex(FunctionArguments, "SJ_PARAM_START") + 1 To ArgIndex(FunctionArguments, "SJ_PARAM_END") - 1
                m_SJ_Param_Args_Col.Add(FunctionArguments(i))
            Next
        End If
        ReDim m_SJ_Param_Args(m_SJ_Param_Args_Col.Count - 1)
        i = 0
        For Each SJ_Param_Args As IFunctionArgument In m_SJ_Param_Args_Col
            m_SJ_Param_Args(i) = SJ_Param_Args
            i = i + 1
        Next


        ' read caption values
        If Not (m_SJ_Param_Args Is Nothing) Then
            ' The first CommTransactionsFinished after this read enables the simulation buttons.
            Call Me.ReadFromDevice(m_SJ_Param_Args)
        End If
    End Sub
    ''' <summary>
    ''' Set when a button press opens the connection, so it is opened once per run and closed when a
    ''' non-continuous simulation ends.
    ''' </summary>
    Dim m_ComStarted As Boolean = False
    Public Overrides Function Close() As Boolean
        ' Closing before the first readout has finished asks the user; answering No returns False
        ' and leaves the dialog open.
        If m_privateDialogsAllowed And Not m_Initial_Selectors_readout_finished Then
            If AppEnvironment.ShowMessage(Translator.GetEntry("MSG_Initializing_Cancel"), Translator.GetEntry("MSG_Initializing"), Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Exclamation, Windows.Forms.MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes Then
                If Not ICommunication Is Nothing Then
                    ICommunication.closeConnection()
                End If
                Return MyBase.Close()
            Else
                Return False
            End If
        End If
        If Not ICommunication Is Nothing Then
            ICommunication.closeConnection()
        End If
        Return MyBase.Close()
    End Function

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        ' Custom captions are translation keys, so after each control's own translation they are
        ' looked up again in the new language; an empty caption keeps the control's default.
        If m_ComponentsInitialized Then
            For j As Integer = 0 To m_SimulationCtrls.Length - 1
                ' Behandle die Additional Param
                m_SimulationCtrls(j).ParamCtr.SetLanguage(Translator)
                If String.Compare(m_SimulationCtrls(j).UserDefinedCaption, "") <> 0 Then
                    m_SimulationCtrls(j).ParamCtr.Caption = Translator.GetEntry(m_SimulationCtrls(j).UserDefinedCaption)
                End If
            Next
        End If
    End Sub

    Public Overrides Sub UpdateDataToExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.UpdateDataToExternalControl(a_parameters, a_env)
        ' Stored for the rebuild in CommTransactionsFinished.
        m_parameters = a_parameters
    End Sub
    Public Overrides Sub UpdateDataFromExternalControl(ByVal a_parameters() As IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.UpdateDataFromExternalControl(a_parameters, a_env)
    End Sub

    Private Sub InitializeGUI(ByVal SV_Parameter As Collection)
        Call CreateSimulationValueControls(SV_Parameter)
    End Sub

    Protected Sub CreateSimulationValueControls(ByVal SV_Parameter As Collection)
        ' Controls stack downward from (8, 40); each next Y is the previous Y plus the height plus
        ' SV_PARAM_DIST, e.g. a 30-pixel control at Y 40 puts the next one at 75.
        Dim MyLocation As New Drawing.Point(8, 40)

        ReDim m_SimulationCtrls(0)

        ReDim m_SimulationCtrls(SV_Parameter.Count - 1)
        Dim j As Integer
        ' The Collection is 1-based while the control array is 0-based, hence j = i - 1; i also
        ' suffixes the control name.
        For i As Integer = 1 To SV_Parameter.Count
            j = i - 1
            m_SimulationCtrls(j) = New CSimulationParamControl
            m_SimulationCtrls(j).Name = m_SimulationCtrls(j).Name & i.ToString
            m_SimulationCtrls(j).ArgsId = CType(SV_Parameter(i), ParamType).ArgsID
            m_SimulationCtrls(j).Location = MyLocation
            If String.Compare(CType(SV_Parameter(i), ParamType).UserDefinedCaption, "") <> 0 Then
                m_SimulationCtrls(j).UserDefinedCaption = CType(SV_Parameter(i), ParamType).UserDefinedCaption
                m_SimulationCtrls(j).ParamCtr.Caption = Translator.GetEntry(m_SimulationCtrls(j).UserDefinedCaption)
            End If

            ' An empty ID on the argument at ArgsID + SV_CONV_FACTOR_OFFSET gives a fixed numeric
            ' factor. Any other ID attaches the TemperatureConversion method from GDCLib.dll,
            ' called with the conversion-factor and edit arguments.
            If String.Compare(FunctionArguments(CType(SV_Parameter(i), ParamType).ArgsID + SV_CONV_FACTOR_OFFSET).ID, "") = 0 Then
                m_SimulationCtrls(j).ParamCtr.Conversion = FunctionArguments(CType(SV_Parameter(i), ParamType).ArgsID + SV_CONV_FACTOR_OFFSET).DoubleValue
            Else
                Dim args(1) As IFunctionArgument
                args(0) = FunctionArguments(CType(SV_Parameter(i), ParamType).ArgsID + SV_CONV_FACTOR_OFFSET)
                args(1) = FunctionArguments(CType(SV_Parameter(i), ParamType).ArgsID + SV_EDIT_OFFSET)

                ' attach the predefined dll for conversion settings
                m_SimulationCtrls(j).ParamCtr.SetConversionMethodInfo("GDCLib.dll", "TemperatureConversion", args)

            End If
            m_SimulationCtrls(j).ParamCtr.AppEnv = AppEnvironment
            m_SimulationCtrls(j).ParamCtr.FuncArg = FunctionArguments(CType(SV_Parameter(i), ParamType).ArgsID)
            ' The edit value and the control type come from arguments at fixed offsets from
            ' ArgsID; a class other than VALUE, COMBOBOX or STRING leaves the control type
            ' unchanged.
            m_SimulationCtrls(j).ParamCtr.Edit = FunctionArguments(CType(SV_Parameter(i), ParamType).ArgsID + SV_EDIT_OFFSET).Value
            Select Case FunctionArguments(CType(SV_Parameter(i), ParamType).ArgsID + SV_CLASS_OFFSET).Value
                Case "VALUE"
                    ' core
                    m_SimulationCtrls(j).ParamCtr.ControlType = CParameterControl.e_ParamType.Value
                Case "COMBOBOX"
                    ' core
                    m_SimulationCtrls(j).ParamCtr.ControlType = CParameterControl.e_ParamType.Combo
                Case "STRING"
                    ' core
                    m_SimulationCtrls(j).ParamCtr.ControlType = CParameterControl.e_ParamType.[String]
            End Select


            m_SimulationCtrls(j).SimCmd = CType(SV_Parameter(i), ParamType).SimCmd
            m_SimulationCtrls(j).Continuously = CType(SV_Parameter(i), ParamType).continuously

            m_SimulationCtrls(j).Visible = True
            ' Buttons stay disabled until the first readout has finished; after a later rebuild
            ' they start enabled.
            m_SimulationCtrls(j).SimulationButton.Enabled = m_Initial_Selectors_readout_finished
            m_SimulationCtrls(j).SimButton.TranslatorKey = "CAP_BtnStart"
            Translator.RegisterCtrl(m_SimulationCtrls(j).SimulationButton)

            ' Both events route back here, so one pair of handlers serves every control; the
            ' sender identifies which one fired.
            AddHandler m_SimulationCtrls(j).KeyPressed, AddressOf m_SimulationCtrl_Button_KeyPressed
            AddHandler m_SimulationCtrls(j).DataChangedByUser, AddressOf m_SimulationCtrl_ParamCtr_DataChangedByUser


            Me.ParamPanel.Controls.Add(m_SimulationCtrls(j))
            MyLocation.Y = MyLocation.Y + m_SimulationCtrls(j).Height + SV_PARAM_DIST
        Next i
    End Sub

    ''' <summary>
    ''' Returns the index of the first argument whose Value equals the marker; with no match the
    ''' function ends without Return and yields 0.
    ''' </summary>
    Private Shared Function ArgIndex(ByVal a_args() As IFunctionArgument, ByVal index As String) As Integer
        Dim i As Integer
        For i = 0 To a_args.Length - 1
            If (a_args(i).Value = index) Then
                Return i
            End If
        Next
    End Function
    ''' <summary>
    ''' Always searches FunctionArguments, even when the array later passed to ArgIndex differs; no
    ''' match yields False.
    ''' </summary>
    Protected Function ListAvailable(ByVal ListName As String) As Boolean
        Dim i As Integer
        For i = 0 To FunctionArguments.Length - 1
            If (FunctionArguments(i).Value = ListName) Then
                Return True
            End If
        Next
    End Function


    ''' <summary>
    ''' Decodes the simulation value at index. The value argument's ID must be a bare number or
    ''' three ';'-separated parts with "_PARAMETER" in the middle, e.g. "12;_PARAMETER;x" gives
    ''' ParamID 12. The caption, simulation command and continuous flag come from index + 1, + 5 and
    ''' + 6.
    ''' </summary>
    Private Shared Function NewSimValue(ByVal index As Integer, ByVal m_Args() As IFunctionArgument) As ParamType
        Dim m_SimValue As New ParamType
        Dim m_IDParts() As String = m_Args(SELECTOR_ID + index).ID.Split(";"c)
        
        If ((m_IDParts.Length = 3) AndAlso (String.Compare(m_IDParts(1), "_PARAMETER") = 0)) Or (m_IDParts.Length = 1) Then
            m_SimValue.ParamID = CType(m_IDParts(0), Integer)
            m_SimValue.ArgsID = index
            m_SimValue.UserDefinedCaption = m_Args(SV_USER_DEFINED_CAPTION_OFFSET + index).Value
            m_SimValue.SimCmd = (m_Args(SV_SIM_CMD_OFFSET + index))
            m_SimValue.continuously = CType(m_Args(SV_SIM_MODE_OFFSET + index).Value, Boolean)
            Return m_SimValue
        Else
            ' Nothing for a Structure is its default value, so ArgsID is 0, which callers use to
            ' drop the entry.
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Walks SIMULATION_START..SIMULATION_END as repeated blocks: DEPENDENCY_START, dependency
    ''' lines, DEPENDENCY_END, then SIM_VALUE_START and the value. A block's value is kept only if
    ''' every dependency matches.
    ''' </summary>
    Protected Function DependentSimValues(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Collection

        Dim selectors As IFunctionArgument
        Dim SV_Values As New Collection
        Dim i As Integer
        If ListAvailable("SIMULATION_START") Then
            i = ArgIndex(a_args, "SIMULATION_START") + 1
            ' ArgIndex is evaluated again on each pass; the loop ends only when i lands exactly on
            ' the SIMULATION_END marker.
            While Not (i = ArgIndex(a_args, "SIMULATION_END"))
                Dim add_param_sim_val As Boolean = True 'Add the parameter to the list of the simulation values
                ' Moves from DEPENDENCY_START onto the first dependency line.
                i = i + 1
                Try
                    While Not (a_args(i).Value = "DEPENDENCY_END")
                        ' Each dependency line reads "selectorID;v1,v2,...". For example "7;1,3"
                        ' holds when the selector with ID "7" has IntValue 1 or 3; a value of 2
                        ' drops the whole block.
                        Dim Sel_dep_string() As String = a_args(i).Value.Split(";"c)
                        Dim Sel_dep_values() As String = Sel_dep_string(1).Split(","c)
                        Dim found_selector As Boolean = False
                        For Each selectors In m_Selectors
                            If selectors.ID = Sel_dep_string(0) Then
                                Dim found_sel_value As Boolean = False
                                For ii As Integer = 0 To Sel_dep_values.Length - 1
                                    If selectors.IntValue = CType(Sel_dep_values(ii), Integer) Then
                                        found_sel_value = True
                                        Exit For
                                    End If
                                Next
                                ' ANDing means any failed dependency excludes the value, whatever
                                ' later lines match.
                                add_param_sim_val = add_param_sim_val And found_sel_value
                                i = i + 1
                                found_selector = True
                                Exit For
                            End If
                        Next
                        ' An unknown selector ID still moves past the line and is reported, but
                        ' leaves the flag unchanged.
                        If Not (found_selector) Then
                            i = i + 1
                            AppEnvironment.ShowMessage(String.Format(Translator.GetEntry("MSG_SelectorNotFound"), Sel_dep_string(0).ToString), Translator.GetEntry("CAP_DTMMasterDataBaseError"), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1)
                        End If
                    End While
                Catch ex As Exception
                    ' A malformed line, e.g. one without ';' or with a non-numeric value, lands
                    ' here. The message is shown, and processing continues at the current i with
                    ' the flag as it stood.
                    Dim msg As String = "Error: Test dependency" & vbNewLine & _
                            "Source:  " & ex.Source & vbNewLine & _
                            "Message: " & ex.Message
                    a_env.ShowMessage(msg, _
                            "An Exception occured in Function gdc.Methods.CGDCSimulation.DependentSimValues", _
                            Windows.Forms.MessageBoxButtons.OK, _
                            Windows.Forms.MessageBoxIcon.Error, _
                            Windows.Forms.MessageBoxDefaultButton.Button1)
                End Try
                ' Scans forward to SIM_VALUE_START, then steps past the marker so NewSimValue
                ' receives the index of the value argument.
                If (add_param_sim_val) Then
                    'Check if the specifyed parameter is a simulation value
                    While Not ((a_args(i).Value = "SIM_VALUE_START") Or (a_args(i).Value = "SIMULATION_END"))
                        i = i + 1
                    End While
                    i = i + 1
                    Dim simValue As ParamType = NewSimValue(i, a_args)
                    If simValue.ArgsID <> 0 Then SV_Values.Add(simValue)
                End If
                ' Moves on to the next block's DEPENDENCY_START, or to SIMULATION_END, which ends
                ' the outer loop.
                While Not ((a_args(i).Value = "DEPENDENCY_START") Or (a_args(i).Value = "SIMULATION_END"))
                    i = i + 1
                End While
            End While
        Else
            ' Without a SIMULATION list there are no dependencies, and only the single value after
            ' SIM_VALUE_START is decoded.
            i = ArgIndex(a_args, "SIM_VALUE_START") + 1
            Dim simValue As ParamType = NewSimValue(i, a_args)
            If simValue.ArgsID <> 0 Then SV_Values.Add(simValue)
        End If
        Return SV_Values
    End Function

    ''' <summary>
    ''' Compares each current selector IntValue with the snapshot at the same index and returns True
    ''' at the first difference, e.g. snapshot {2, 5} against current {2, 6}. Prev_Selectors must
    ''' hold at least as many entries as Curr_Selectors.
    ''' </summary>
    Private Function SelectorChanged(ByRef Prev_Selectors() As Integer, ByRef Curr_Selectors As Collection) As Boolean
        Dim selectorValues(Curr_Selectors.Count - 1) As IFunctionArgument
        Dim selector As IFunctionArgument
        Dim i As Integer = 0
        For Each selector In Curr_Selectors
            selectorValues(i) = selector
            i = i + 1
        Next
        Dim ArraysDiffer As Boolean
        For i = 0 To Curr_Selectors.Count - 1
            If selectorValues(i).IntValue <> Prev_Selectors(i) Then
                ArraysDiffer = True
                Exit For
            End If
        Next
        Return ArraysDiffer
    End Function
    Public Sub m_SimulationCtrl_ParamCtr_DataChangedByUser(ByVal sender As CSimulationParamControl)
        If FunctionArguments(sender.ArgsId).Value <> sender.ParamCtr.Value Then
        End If
    End Sub

    ''' <summary>
    ''' Close reads this flag to decide whether to ask before closing during the first readout.
    ''' </summary>
    Private Sub SetPrivateDialogBehaviour()
        If AppEnvironment.PrivateDialogEnabled Then
            m_privateDialogsAllowed = True
        Else
            m_privateDialogsAllowed = False
        End If
    End Sub
    ''' <summary>
    ''' Starts a simulation or, during a continuous one, stops it.
    ''' </summary>
    Public Sub m_SimulationCtrl_Button_KeyPressed(ByVal sender As CSimulationParamControl)
        If Not ICommunication Is Nothing Then
            ' Opened once per run; m_ComStarted stays True until CommTransactionsFinished closes
            ' the connection after a non-continuous run.
            If Not m_ComStarted Then
                ICommunication.openConnection(TValidateType.DefaultValidation)
                m_ComStarted = True
            End If
            If Not m_simulation_Continuously Then
                If Not sender.ParamCtr.DataState = CParameterControl.e_DataState.ERROR Then
                    If AppEnvironment.ShowMessage(Translator.GetEntry("MSG_Sim_will_impact_output"), Translator.GetEntry("CAP_Simulation_GDCLib"), MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.OK Then

                        sender.SimulationButton.TranslatorKey = "CAP_BtnStop"
                        sender.ParamCtr.Enabled = False
                        ' Translating again makes the new Stop key show on the button.
                        Call SetLanguage(AppEnvironment.Language)
                        For Each simvalue As CSimulationParamControl In m_SimulationCtrls
                            'Alle den Button haben
                            If Not simvalue Is sender Or Not sender.Continuously Then
                                simvalue.Enabled = False
                            End If
                        Next

                        m_simulation_Continuously = sender.Continuously
                        m_SimValue = sender
                        ' The entered value is copied into the simulation command argument and
                        ' written; completion of that write drives CommTransactionsFinished.
                        m_SimValue.SimCmd.Value = sender.ParamCtr.Value
                        Call WriteToDevice(m_SimValue.SimCmd)
                    End If
                Else
                    AppEnvironment.ShowMessage(Translator.GetEntry("MSG_Simulation_Value_Invalid"), Translator.GetEntry("CAP_Simulation_GDCLib"), MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                End If
            Else

                ' Pressing during a continuous run only clears the flag; the next finished
                ' transaction then takes the restore path instead of writing again.
                m_simulation_Continuously = False
                Return
            End If
        Else
            AppEnvironment.ShowMessage(Translator.GetEntry("MsgConnectionNotEstablished"), Translator.GetEntry("CaptionNoConnection"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End If
    End Sub

    Dim m_Initial_Selectors_readout_finished As Boolean = False
    Dim m_privateDialogsAllowed As Boolean = False
    ''' <summary>
    ''' This routine is called upon completion of all communication transactions.
    ''' Herein, error processing should occur.  Connection closing is also done 
    ''' here so that data read / write operations all may occur within the same
    ''' connection, without the necessity to close the connection manually.
    ''' </summary>
    Private Sub CGDCSimulation2_CommTransactionsFinished() Handles MyBase.CommTransactionsFinished
        ' With an active simulation, continuous mode sends the same command again after each
        ' completion, so writes repeat until the flag is cleared.
        If Not (m_SimValue Is Nothing) Then
            If m_simulation_Continuously Then
                Call WriteToDevice(m_SimValue.SimCmd)
            Else
                ' Closed only if a button press opened it.
                If m_ComStarted And (Not ICommunication Is Nothing) Then
                    ICommunication.closeConnection()
                    m_ComStarted = False
                End If

                ' Undoes the button handler: the Start caption returns, and the value and all
                ' controls are enabled again.
                m_SimValue.SimulationButton.TranslatorKey = "CAP_BtnStart"
                m_SimValue.ParamCtr.Enabled = True
                Call SetLanguage(AppEnvironment.Language)
                For Each simvalue As CSimulationParamControl In m_SimulationCtrls
                    simvalue.Enabled = True
                Next


            End If
        End If
        ' When a selector differs from the snapshot, every control is rebuilt from m_parameters,
        ' since the set of values whose dependencies hold may have changed. The snapshot is then
        ' taken again so the next check compares against the new values.
        If SelectorChanged(m_SelectorArray, m_Selectors) Then
            ParamPanel.Controls.Clear()
            For Each oldCtrl As CSimulationParamControl In m_SimulationCtrls
                oldCtrl.Dispose()
            Next
            ' Erzeuge neue Kontrollelemente
            m_SimulationValues = DependentSimValues(m_parameters, m_env)
            Call InitializeGUI(m_SimulationValues)
            Call SetLanguage(m_env.Language)
            Dim i As Integer = 0
            ReDim m_SelectorArray(m_Selectors.Count - 1)
            For Each Selector As IFunctionArgument In m_Selectors
                m_SelectorArray(i) = Selector.IntValue
                i = i + 1
            Next
        End If
        ' On the first completion only, the simulation buttons are enabled and the update event is
        ' raised.
        If Not m_Initial_Selectors_readout_finished Then

            For i As Integer = 0 To m_SimulationValues.Count - 1
                m_SimulationCtrls(i).SimulationButton.Enabled = True
            Next
            m_Initial_Selectors_readout_finished = True
            Call RaiseUpdateDataEvent()
        End If
    End Sub

End Class
