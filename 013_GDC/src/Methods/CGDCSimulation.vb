Imports JALDETO.GUI.Controls.CParameterControl
Imports System.Globalization
Imports MIDETRA.DTM.PrivateFunctions
Imports GDC.GUI.Controls
Imports GDC.GUI.Controls.CSimulationParamControl


Namespace Methods
''' <summary>
''' Class for GUI small method for DTM device specific GUIs.
''' </summary>
''' <remarks>
''' Description of argument list:
''' First row: 'paramID' for first parameter (Integer or pArameterintegerID)
''' Second row: 'user defined caption' for first parameter (String or user defined string or user defined enumList captions)
''' Third row: 'Class' Class for Parameter (VALUE (editable) or COMBOBOX with defined enumList values)
''' Fourth row: 'Edit type' (Integer Values(negative) with defined decimal positioning or empty string)
''' Fifth row: 'Conversion' Conversion factor for floating point values
''' Sixth row: 'Command to start simulation' the command if the button 'Start' is clicked
''' Seventh row: 'Run continously' TRUE, if the command shall send on each value change of simulation value
'''                          FALSE if the command shall send only on click at 'start' button
''' </remarks>
Friend Class CGDCSimulation
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod

    '-------------------------------------------------------------------------------
    'code module for simulation parameter setup
    'DTMSoftware simulation ToolTip
    '-------------------------------------------------------------------------------

    Private WithEvents m_Communication As MIDETRA.DTM.PrivateFunctions.ICommunication

    ''' <summary>
    ''' Vertical gap in pixels between stacked simulation controls.
    ''' </summary>
    Private Const SV_PARAM_DIST As Integer = 5
    ''' <summary>
    ''' Each simulation value takes seven consecutive arguments; the offsets below are relative to
    ''' the block's first argument. Example: a block starting at 12 has its caption at 13, class at
    ''' 14, edit at 15, conversion at 16, command at 17 and mode at 18.
    ''' </summary>
    Private Const SV_STRUCT_SIZE As Integer = 7
    Private Const SV_VALUE_OFFSET As Integer = 0
    Private Const SV_USER_DEFINED_CAPTION_OFFSET As Integer = 1
    Private Const SV_CLASS_OFFSET As Integer = 2
    Private Const SV_EDIT_OFFSET As Integer = 3
    Private Const SV_CONV_FACTOR_OFFSET As Integer = 4
    Private Const SV_SIM_CMD_OFFSET As Integer = 5
    Private Const SV_SIM_MODE_OFFSET As Integer = 6

    Private Const SELECTOR_ID As Integer = 0
    Private Const SELECTOR_VALUE As Integer = 1

    Private m_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
    Private m_ComponentsInitialized As Boolean = False
    Private m_SimulationCtrls() As CSimulationParamControl
    Private m_ApplyButton As JALDETO.GUI.Controls.CJaldetoButton
    Private m_simulation_Continuously As Boolean = False
    Private m_SimValue As CSimulationParamControl
    Private m_SimulationValues As Collection
    Private m_MethodClosed As Boolean = False
    Private m_Selectors As New Collection

    ''' <summary>
    ''' One configured simulation value. A default instance has ArgsID 0, no caption and no SimCmd.
    ''' </summary>
    Private Structure ParamType
        Private myUserDefinedCaption As String
        Private myParamID As Integer
        Private myArgsID As Integer
        Private myParamClass As String
        Private myEdit As String
        Private myConvFactor As String
        Private mySimCmd As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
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

        Friend Property SimCmd() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
            Get
                Return mySimCmd
            End Get
            Set(ByVal value As MIDETRA.DTM.PrivateFunctions.IFunctionArgument)
                mySimCmd = value
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Signatures match the communication handlers so they can be passed to Invoke and re-run on
    ''' the UI thread.
    ''' </summary>
    Private Delegate Sub ErrorAsyncEvent(ByVal a_args As MIDETRA.DTM.PrivateFunctions.ICommunicationItemEventArgs)
    Private Delegate Sub ReadAsyncEvent(ByVal a_args As MIDETRA.DTM.PrivateFunctions.IReadItemEventArgs)
    Private Delegate Sub WriteAsyncEvent(ByVal a_args As MIDETRA.DTM.PrivateFunctions.ICommunicationItemEventArgs)


    ''' <summary>
    ''' Constructor for method control
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        Call MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Use this constructor if access to function arguments and application
    ''' environment is desired.
    ''' </summary>
    ''' <remarks>
    ''' If functionargument are provided, the available limit list can be specified.
    ''' </remarks>
    Public Sub New(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' add the translation entries to the dictionary
        Translator.AddDictionaryFile("GDCLibDictionary")
        Translator.AddDictionaryFile("DTMDataModel")
        Translator.RunTranslation(AppEnvironment.Language)

        'backup list
        m_args = a_args

        ' cycle through all arguments and look for device selectors
        If (ListAvailable("SELECTOR_START") = True) Then

            ' Selectors are the arguments strictly between the two markers, e.g. START at 3 and
            ' END at 6 gives arguments 4 and 5. If SELECTOR_END is missing, ArgIndex returns 0,
            ' upper becomes -1 and no selector is read.
            Dim lower As Integer = ArgIndex(m_args, "SELECTOR_START") + 1
            Dim upper As Integer = ArgIndex(m_args, "SELECTOR_END") - 1

            For i As Integer = lower To upper
                m_Selectors.Add(m_args(i))
            Next

        End If

        ' Must run after m_Selectors is filled, because dependency entries are matched against it.
        m_SimulationValues = DependentSimValues(m_args, a_env)
        InitializeGUI(m_SimulationValues)

        ' Initialize the progress bar
        CJaldetoProgressBar1.Visible = False

        ' SetLanguage only walks m_SimulationCtrls once this flag is set; before InitializeGUI the
        ' array is Nothing.
        m_ComponentsInitialized = True

        ' translate the texts
        SetLanguage(a_env.Language)

        ' set the ICommunication interface
        m_Communication = a_env.Communication

    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        If m_ComponentsInitialized Then
            For i As Integer = 0 To m_SimulationCtrls.Length - 1
                m_SimulationCtrls(i).ParamCtr.SetLanguage(Translator)
                If String.Compare(m_SimulationCtrls(i).UserDefinedCaption, "") <> 0 Then
                    ' The user-defined caption is a dictionary key; the translated entry is
                    ' displayed. It is written after ParamCtr.SetLanguage, so it is the last
                    ' caption set here.
                    m_SimulationCtrls(i).ParamCtr.Caption = Translator.GetEntry(m_SimulationCtrls(i).UserDefinedCaption)
                End If
            Next
        End If
    End Sub

    Public Overrides Sub UpdateDataFromExternalControl(ByVal a_parameters As MIDETRA.DTM.PrivateFunctions.IFunctionArgument(), ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)

        ' call function of base class
        MyBase.UpdateDataFromExternalControl(a_parameters, a_env)

    End Sub

    Public Overrides Sub UpdateDataToExternalControl(ByVal a_parameters As MIDETRA.DTM.PrivateFunctions.IFunctionArgument(), ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)

        ' call function of base class
        MyBase.UpdateDataToExternalControl(a_parameters, a_env)


    End Sub

    Public Overrides Function Close() As Boolean
        m_MethodClosed = True
        If Not (ICommunication Is Nothing) Then
            ' Pending asynchronous requests are aborted before the connection is closed, then the
            ' base class closes. Always returns True.
            ICommunication.abortAllAsync()
            ICommunication.closeConnection()
        End If
        MyBase.Close()
        Return True
    End Function

    Private Sub InitializeGUI(ByVal SV_Parameter As Collection)
        'setting the simulation parameters according to the arguments in the config file
        CreateSimulationValueControls(SV_Parameter)
    End Sub

    ''' <summary>
    ''' Check if list with name <paramref name="ListName"/> is defined in App.config. 
    ''' For used with e.g. enumlist
    ''' </summary>
    ''' <param name="ListName">Name of limit list to check for.</param>
    ''' <returns>Bool value, true, if list is available, false, if list is not in app.config file</returns>
    ''' <remarks></remarks>
    Protected Function ListAvailable(ByVal ListName As String) As Boolean
        ' Compares argument values, not IDs; returns False when nothing matches.
        For iArg As Integer = 0 To FunctionArguments.Length - 1
            If FunctionArguments(iArg).Value = ListName Then
                Return True
            End If
        Next
    End Function

    ''' <summary>
    ''' function to read the simulation values
    ''' </summary>
    ''' <param name="a_args"></param>
    ''' <param name="a_env"></param>
    ''' <remarks></remarks>
    <Obsolete("Evaluation of Simulation Values with dependencies should be used ...")> _
    Protected Function SimValues(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment) As Collection
        Dim SimulationValues As New Collection
        With Me
            ' Only whole blocks are read: 15 arguments give 15 \ 7 = 2 blocks and the last
            ' argument is ignored.
            For arg_index As Integer = 0 To a_args.Length \ SV_STRUCT_SIZE - 1
                Dim newValue As New ParamType
                newValue.ParamID = .FunctionArguments(SV_VALUE_OFFSET + (arg_index * SV_STRUCT_SIZE)).ID
                newValue.ArgsID = Parameter_ID(a_args, a_env, newValue.ParamID)
                newValue.UserDefinedCaption = .FunctionArguments(SV_USER_DEFINED_CAPTION_OFFSET + arg_index * SV_STRUCT_SIZE).Value
                newValue.SimCmd = .FunctionArguments(SV_SIM_CMD_OFFSET + arg_index * SV_STRUCT_SIZE)
                newValue.continuously = .FunctionArguments(SV_SIM_MODE_OFFSET + arg_index * SV_STRUCT_SIZE).Value
                SimulationValues.Add(newValue)
            Next
        End With
        Return SimulationValues
    End Function

    ''' <summary>
    ''' Small function to read the simulation values depending on selected Device-ID ('SELECTOR')
    ''' </summary>
    ''' <remarks></remarks>
    Protected Function DependentSimValues(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment) As Collection
        Dim SimulationValues As New Collection
        ' chek if multiple simulations are available
        If ListAvailable("SIMULATION_START") Then
            ' SIMULATION_START followed directly by SIMULATION_END yields an empty collection.
            Dim SimulationIndexNew As Integer = ArgIndex(a_args, "SIMULATION_START") + 1
            ' search for simulations
            Do While Not (SimulationIndexNew = ArgIndex(a_args, "SIMULATION_END"))
                Dim dependency As Boolean = True
                ' Steps over DEPENDENCY_START; each pass starts on that marker.
                SimulationIndexNew += 1
                Try
                    ' Multiple simulations valid for the selected device found - check for dependencies ...
                    Do While Not (a_args(SimulationIndexNew).Value = "DEPENDENCY_END")
                        ' is Dependency valid?
                        Dim dependencyArgs() As String = a_args(SimulationIndexNew).Value.Split(";")
                        Dim dependencyValues() As String = dependencyArgs(1).Split(",")
                        ' is device ID available?
                        Dim foundID As Boolean = False
                        For Each selector As IFunctionArgument In m_Selectors
                            If selector.ID = dependencyArgs(0) Then
                                Dim valueFound As Boolean = False
                                For element As Integer = 0 To dependencyValues.Length - 1
                                    If selector.IntValue = CInt(dependencyValues(element)) Then
                                        valueFound = True
                                        Exit For
                                    End If
                                Next
                                ' All entries of a group must hold. An entry whose selector ID is
                                ' not in m_Selectors leaves the result unchanged and only shows a
                                ' message.
                                dependency = dependency And valueFound
                                SimulationIndexNew += 1
                                foundID = True
                                Exit For
                            End If
                        Next
                        If (foundID = False) Then
                            SimulationIndexNew += 1
                            AppEnvironment.ShowMessage(String.Format(Translator.GetEntry("MSG_SelectorNotFound"), dependencyArgs(0).ToString),
                                                       Translator.GetEntry("CAP_DTMMasterDataBaseError"),
                                                       MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        End If
                    Loop
                Catch ex As Exception
                    ' An entry without ";" or with a non-numeric value throws; the inner loop
                    ' stops there and dependency keeps the value it had so far.
                    Dim message As String = "Error: Test dependency" & vbNewLine &
                                                "Source:  " & ex.Source & vbNewLine &
                                                "Message: " & ex.Message
                    a_env.ShowMessage(message,
                                      "An Exception occured in Function gdc.Methods.CGDCSimulation.DependentSimValues",
                                      MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                End Try
                ' Only the first SIM_VALUE_START after a matching group is read; any further one
                ' before the next DEPENDENCY_START is skipped by the search below.
                If dependency Then
                    ' dependency valid for the selected device, search for Sim-Value
                    Do While (Not (a_args(SimulationIndexNew).Value = "SIM_VALUE_START") And Not (a_args(SimulationIndexNew).Value = "SIMULATION_END"))
                        SimulationIndexNew += 1
                    Loop
                    ' Steps past SIM_VALUE_START so the index points to the first argument of the
                    ' block.
                    SimulationIndexNew += 1
                    SimulationValues.Add(NewSimValue(SimulationIndexNew, a_args))
                End If
                ' search for next dependency
                Do While (Not (a_args(SimulationIndexNew).Value = "DEPENDENCY_START") And Not (a_args(SimulationIndexNew).Value = "SIMULATION_END"))
                    SimulationIndexNew += 1
                Loop
            Loop
        Else
            ' backward compatibility - check also for Sim-Values, if no dependency available
            Dim SimulationIndexNew As Integer = ArgIndex(a_args, "SIM_VALUE_START") + 1
            ' Without SIMULATION_START exactly one value is read, from the block after
            ' SIM_VALUE_START, and the selectors play no part.
            SimulationValues.Add(NewSimValue(SimulationIndexNew, a_args))
        End If
        Return SimulationValues
    End Function


    Private Shared Function NewSimValue(ByVal index As Integer, ByVal m_Args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument) As ParamType
        ' function to look for a new 'SimValue'
        Dim newValue As New ParamType
        ' check for Sim-Value dependencies
        Dim idArg() As String = m_Args(SV_VALUE_OFFSET + index).ID.Split(";")
        ' AndAlso binds tighter than Or: accepted are a plain ID or a three-part ID whose middle
        ' part is "_PARAMETER". Anything else yields an empty ParamType with ArgsID 0 and no
        ' SimCmd.
        If idArg.Length = 3 AndAlso String.Compare(idArg(1), "_PARAMETER") = 0 Or idArg.Length = 1 Then
            ' The first part is converted to Integer implicitly, so a non-numeric ID throws here.
            newValue.ParamID = idArg(0)
            ' ArgsID indexes the list passed in; CreateSimulationValueControls applies it to
            ' FunctionArguments, so both must be the same list.
            newValue.ArgsID = index
            newValue.UserDefinedCaption = m_Args(SV_USER_DEFINED_CAPTION_OFFSET + index).Value
            newValue.SimCmd = m_Args(SV_SIM_CMD_OFFSET + index)
            ' The mode text is converted to Boolean implicitly, e.g. "True" or "False"; text that
            ' is neither Boolean nor numeric throws.
            newValue.continuously = m_Args(SV_SIM_MODE_OFFSET + index).Value
            NewSimValue = newValue
        Else
            NewSimValue = New ParamType
        End If
    End Function


    ''' <summary>
    ''' creating the simulation value controls
    ''' </summary>
    ''' <param name="SV_Parameter"></param>
    ''' <remarks></remarks>
    Protected Sub CreateSimulationValueControls(ByVal SV_Parameter As Collection)
        ' Controls are stacked from Y = 40; each next one starts at the previous Y plus its height
        ' plus SV_PARAM_DIST, e.g. 40 + 60 + 5 = 105 after a control 60 high.
        Dim yPos As Integer = 40
        Dim iSV_Param_Pos As New Point(8, yPos)
        Dim iNewPos As Integer
        ReDim m_SimulationCtrls(0)
        ' With an empty collection this gives a zero-length array (upper bound -1), so loops over
        ' m_SimulationCtrls do nothing.
        ReDim m_SimulationCtrls(SV_Parameter.Count - 1)
        ' The Collection is 1-based and the array 0-based, hence iNewPos = index - 1; index also
        ' makes each control name unique.
        For index As Integer = 1 To SV_Parameter.Count
            iNewPos = index - 1
            m_SimulationCtrls(iNewPos) = New CSimulationParamControl ' instantiate the new Parameter control
            m_SimulationCtrls(iNewPos).Name = m_SimulationCtrls(iNewPos).Name & index.ToString
            ' ParamType is a structure, so each CType unboxes a copy. ArgsID is the absolute index
            ' of the block's first argument in FunctionArguments.
            m_SimulationCtrls(iNewPos).ArgsId = CType(SV_Parameter(index), ParamType).ArgsID
            m_SimulationCtrls(iNewPos).Location = iSV_Param_Pos
            If String.Compare(CType(SV_Parameter(index), ParamType).UserDefinedCaption, "") <> 0 Then
                m_SimulationCtrls(iNewPos).UserDefinedCaption = CType(SV_Parameter(index), ParamType).UserDefinedCaption
                m_SimulationCtrls(iNewPos).ParamCtr.Caption = Translator.GetEntry(m_SimulationCtrls(iNewPos).UserDefinedCaption)
            End If
            ' Initializing the Conversion Factor ...
            Dim args(1) As MIDETRA.DTM.PrivateFunctions.IFunctionArgument
            ' An empty ID on the conversion argument means its value is a fixed factor; otherwise
            ' the conversion and edit arguments are passed to TemperatureConversion in GDCLib.dll.
            If String.Compare(FunctionArguments(CType(SV_Parameter(index), ParamType).ArgsID + SV_CONV_FACTOR_OFFSET).ID, "") = 0 Then
                m_SimulationCtrls(iNewPos).ParamCtr.Conversion = FunctionArguments(CType(SV_Parameter(index), ParamType).ArgsID +
                                                                                  SV_CONV_FACTOR_OFFSET).DoubleValue
            Else
                ReDim args(1)
                args(0) = FunctionArguments(CType(SV_Parameter(index), ParamType).ArgsID + SV_CONV_FACTOR_OFFSET)
                args(1) = FunctionArguments(CType(SV_Parameter(index), ParamType).ArgsID + SV_EDIT_OFFSET)
                m_SimulationCtrls(iNewPos).ParamCtr.SetConversionMethodInfo("GDCLib.dll", "TemperatureConversion", args)
            End If
            m_SimulationCtrls(iNewPos).ParamCtr.AppEnv = AppEnvironment
            m_SimulationCtrls(iNewPos).ParamCtr.FuncArg = FunctionArguments(CType(SV_Parameter(index), ParamType).ArgsID)
            m_SimulationCtrls(iNewPos).ParamCtr.Edit = FunctionArguments(CType(SV_Parameter(index), ParamType).ArgsID + SV_EDIT_OFFSET).Value

            ' A class other than VALUE, COMBOBOX or STRING leaves ControlType unchanged.
            Select Case FunctionArguments(CType(SV_Parameter(index), ParamType).ArgsID + SV_CLASS_OFFSET).Value
                Case "VALUE"
                    m_SimulationCtrls(iNewPos).ParamCtr.ControlType = e_ParamType.Value
                Case "COMBOBOX"
                    m_SimulationCtrls(iNewPos).ParamCtr.ControlType = e_ParamType.Combo
                Case "STRING"
                    m_SimulationCtrls(iNewPos).ParamCtr.ControlType = e_ParamType.String
            End Select
            m_SimulationCtrls(iNewPos).SimCmd = CType(SV_Parameter(index), ParamType).SimCmd
            m_SimulationCtrls(iNewPos).Continuously = CType(SV_Parameter(index), ParamType).continuously
            m_SimulationCtrls(iNewPos).Visible = True
            m_SimulationCtrls(iNewPos).SimButton.TranslatorKey = "CAP_BtnStart"
            ' register button control to translator
            Translator.RegisterCtrl(m_SimulationCtrls(iNewPos).SimulationButton)
            AddHandler m_SimulationCtrls(iNewPos).KeyPressed, AddressOf m_SimulationCtrl_Button_KeyPressed
            AddHandler m_SimulationCtrls(iNewPos).DataChangedByUser, AddressOf m_SimulationCtrl_ParamCtr_DataChangedByUser
            ParamPanel.Controls.Add(m_SimulationCtrls(iNewPos))
            iSV_Param_Pos.Y = iSV_Param_Pos.Y + m_SimulationCtrls(iNewPos).Height + SV_PARAM_DIST
        Next
    End Sub

    ''' <summary>
    ''' Returns the first index whose Value equals the marker, or 0 when none matches, which cannot
    ''' be told apart from a match at index 0.
    ''' </summary>
    Private Shared Function ArgIndex(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal index As String) As Integer

        For arg_index As Integer = 0 To a_args.Length - 1
            If (a_args(arg_index).Value = index) Then
                ArgIndex = arg_index
                Exit For
            End If
        Next
    End Function

    Private Shared Function Parameter_ID(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment, ByVal ParamID As Integer) As Integer
        Try
            For Ix As Integer = LBound(a_args, 1) To UBound(a_args, 1)
                If a_args(Ix).ID <> "" Then
                    ' For IDs containing ";" only the part before the first ";" is compared, and
                    ' the plain comparison below is skipped.
                    If a_args(Ix).ID.IndexOf(";") > 0 Then
                        If CInt(a_args(Ix).ID.Split(";")(0)) <> ParamID Then
                            Continue For
                        Else
                            Return Ix
                        End If
                    End If
                    If CInt(a_args(Ix).ID) = ParamID Then
                        Return Ix
                    End If
                End If
            Next
        Catch ex As Exception
            ' A non-numeric ID ends the search; after the message the function returns 0, as it
            ' does when no ID matches.
            Dim message As String = "An Exception occured in Function GDCLibDictionary.GDCCSimulation" & vbNewLine &
                                    "Source:  " & ex.Source & vbNewLine &
                                    "Message: " & ex.Message
            a_env.ShowMessage(message,
                              "An Exception occured in Function GDCLibDictionary.GDCCSimulation",
                              MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
        End Try
    End Function


    Public Function GetCultureFromThreeLetterIso(ByVal a_ThreeLetterIsoCode As String) As CultureInfo
        For Each ci As CultureInfo In CultureInfo.GetCultures(CultureTypes.AllCultures)
            ' Several cultures share one three-letter code; the first returned by GetCultures
            ' wins. An unknown code gives InvariantCulture.
            If ci.ThreeLetterISOLanguageName = a_ThreeLetterIsoCode Then
                Return ci
            End If
        Next
        Return CultureInfo.InvariantCulture
    End Function

    ''' <summary>
    ''' Handles an error return of the communication interface.
    ''' </summary>
    ''' <param name="a_args"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub ICommunication_ErrorAsyncEvent(ByVal a_args As MIDETRA.DTM.PrivateFunctions.ICommunicationItemEventArgs)

        ' ErrorAsync is asynchronous. If there is a connection problem the code must be 
        '   executed by the main Windows message pump to avoid problems with the GUI.
        ' The Windows message pump is also used with the timers

        If Me.InvokeRequired Then
            ' Re-runs this handler on the UI thread and waits for it; Exit Sub keeps the body from
            ' also running on the calling thread.
            Me.Invoke(New ErrorAsyncEvent(AddressOf ICommunication_ErrorAsyncEvent), New Object() {a_args})
            Exit Sub
        End If

        If Not ICommunication Is Nothing Then
            ICommunication.abortAllAsync()
            ICommunication.closeConnection()
        End If
        ResetSimulationControls()

        ' show a message to the user
        AppEnvironment.ShowMessage("Error reading/writing " & a_args.Item & vbNewLine &
                                   "Response Code: " & a_args.ResponseCode(0).ToString & vbNewLine &
                                   "Error Message: " & a_args.ResponseCodeText & vbNewLine &
                                   "Error Class: " & a_args.ResponseCodeClass.ToString,
                                   "Communication Error",
                                   MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
    End Sub

    ''' <summary>
    ''' Handles the return of a write/read command of the communication interface.
    ''' </summary>
    ''' <param name="a_args"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub ICommunication_ReadAsyncEvent(ByVal a_args As IReadItemEventArgs)

        ' ErrorAsync is asynchronous. If there is a connection problem the code must be 
        '   executed by the main Windows message pump to avoid problems with the GUI.
        ' The Windows message pump is also used with the timers

        If Me.InvokeRequired Then
            Me.Invoke(New ReadAsyncEvent(AddressOf ICommunication_ReadAsyncEvent), New Object() {a_args})
        End If

    End Sub


    ''' <summary>
    ''' Handles the return of a write/read command of the communication interface.
    ''' </summary>
    ''' <param name="a_args"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub ICommunication_WriteAsyncEvent(ByVal a_args As MIDETRA.DTM.PrivateFunctions.ICommunicationItemEventArgs)

        ' wenn fertig, dann UserControl Enablen
        ' ErrorAsync is asynchronous. If there is a connection problem the code must be 
        '   executed by the main Windows message pump to avoid problems with the GUI.
        ' The Windows message pump is also used with the timers

        If Me.InvokeRequired Then
            Me.Invoke(New WriteAsyncEvent(AddressOf ICommunication_WriteAsyncEvent), New Object() {a_args})
            Exit Sub
        End If

        ' Sind wir noch verbunden?
        If Not ICommunication Is Nothing Then
            Try
                ' Only completions for the command of the running simulation value are handled;
                ' other items are ignored.
                If a_args.Item = m_SimValue.SimCmd.CommunicationItem Then
                    ' In continuous mode every completed write of the simulation command sends the
                    ' current value again, so the value keeps being resent until the button is
                    ' pressed again.
                    If m_simulation_Continuously = True Then
                        ICommunication.writeAsync(m_SimValue.SimCmd.CommunicationItem, m_SimValue.ParamCtr.Value)
                    Else
                        ResetSimulationControls()
                        ' A single-shot simulation ends here: the connection opened on Start is
                        ' closed after its one write completes.
                        ICommunication.abortAllAsync()
                        ICommunication.closeConnection()
                    End If
                End If
            Catch ex As Exception
                ResetSimulationControls()
                Try
                    ICommunication.abortAllAsync()
                    ICommunication.closeConnection()
                Catch
                End Try
                AppEnvironment.ShowMessage(ex.Message, "Communication Error",
                                           MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Ends a running simulation in the GUI: restores the Start button and re-enables the controls.
    ''' </summary>
    Private Sub ResetSimulationControls()
        m_simulation_Continuously = False
        If Not m_SimValue Is Nothing Then
            m_SimValue.SimulationButton.TranslatorKey = "CAP_BtnStart"
            m_SimValue.ParamCtr.Enabled = True
        End If
        SetLanguage(AppEnvironment.Language)
        For Each SimParameter As CSimulationParamControl In m_SimulationCtrls
            SimParameter.Enabled = True
        Next
    End Sub

    ''' <summary>
    ''' Handles Value Changed Event of Control when DataChangedByUser was valid
    ''' </summary>
    ''' <param name="sender">receives Simulation Control</param>
    ''' <remarks>Routine handles functions 'After Value Changed function TimeOut'</remarks>
    Public Sub m_SimulationCtrl_ParamCtr_DataChangedByUser(ByVal sender As GDC.GUI.Controls.CSimulationParamControl)
        If FunctionArguments(sender.ArgsId).Value <> sender.ParamCtr.Value Then

        End If
    End Sub

    ''' <summary>
    ''' Handles KeyPress on Send/Stop Button
    ''' </summary>
    ''' <param name="sender">Receives Simulation Control</param>
    ''' <remarks></remarks>
    Public Sub m_SimulationCtrl_Button_KeyPressed(ByVal sender As GDC.GUI.Controls.CSimulationParamControl)


        If Not ICommunication Is Nothing Then
            If m_simulation_Continuously = False Then
                ' check if value is valid
                If sender.ParamCtr.DataState <> JALDETO.GUI.Controls.CParameterControl.e_DataState.ERROR Then
                    If AppEnvironment.ShowMessage(Translator.GetEntry("MSG_Sim_will_impact_output"),
                                                  Translator.GetEntry("CAP_Simulation_GDCLib"),
                                                  MessageBoxButtons.OKCancel,
                                                  MessageBoxIcon.Question,
                                                  MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.OK Then
                        sender.SimulationButton.TranslatorKey = "CAP_BtnStop"
                        sender.ParamCtr.Enabled = False
                        SetLanguage(AppEnvironment.Language)
                        For Each SimParameter As CSimulationParamControl In m_SimulationCtrls
                            ' Every other control is disabled. The sender stays enabled only when
                            ' it runs continuously, so its button can still be pressed to stop;
                            ' its parameter field was disabled just above in either case.
                            If (Not (SimParameter Is sender)) Or (sender.Continuously = False) Then
                                SimParameter.Enabled = False
                            End If
                        Next
                        ' Both fields must be set before writeAsync, because
                        ' ICommunication_WriteAsyncEvent reads them when the write completes to
                        ' decide whether to resend or to stop.
                        m_simulation_Continuously = sender.Continuously
                        m_SimValue = sender
                        ICommunication.openConnection(MIDETRA.DTM.PrivateFunctions.TValidateType.WithoutValidataion)
                        ' should not check value, user should know what he does in simulating DTM values
                        ICommunication.writeAsync(sender.SimCmd.CommunicationItem, sender.ParamCtr.Value)
                    End If
                Else
                    AppEnvironment.ShowMessage(Translator.GetEntry("MSG_Simulation_Value_Invalid"),
                                               Translator.GetEntry("CAP_Simulation_GDCLib"),
                                               MessageBoxButtons.OK,
                                               MessageBoxIcon.Exclamation,
                                               MessageBoxDefaultButton.Button1)
                End If
            Else
                ' Stopping a continuous simulation only clears the flag. The next completed write
                ' then takes the non-continuous branch, which restores the Start button,
                ' re-enables the controls and closes the connection.
                m_simulation_Continuously = False
            End If
        Else
            AppEnvironment.ShowMessage(Translator.GetEntry("MsgConnectionNotEstablished"),
                                       Translator.GetEntry("CaptionNoConnection"),
                                       MessageBoxButtons.OK,
                                       MessageBoxIcon.Error,
                                       MessageBoxDefaultButton.Button1)
        End If

    End Sub


End Class
End Namespace
