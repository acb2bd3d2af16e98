' Implements a wizard step that asks the user for a device number, checks it against preset
' definitions held in the function arguments and, on a match, writes the matching preset values
' back into those arguments. The constructor picks the number kind (C or V) from the first
' argument, sizes the input control and registers translation. StateChanged then drives the steps:
' INIT shows the start prompt, state 1 shows the input control, and state 2 validates through
' EvaluatePresetValues. On failure it returns to state 1 with an error label; on success it
' confirms and raises the update-data event. While the user edits a V number,
' Conv_Number_DataChangedByUser derives several characters of the C number argument from it.
' SetLanguage rebuilds both labels from m_Instruction, so each state change that alters
' m_Instruction calls it afterwards.
Imports JALDETO.GUI.CConst

Namespace Methods
Friend Class CDeviceDetection
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod

#Region "Member Variables"
    ''' <summary>
    ''' Index into the function arguments of the C number whose characters are rewritten from an
    ''' entered V number.
    ''' </summary>
    Private Const C_NO As Integer = 2
    ''' <summary>
    ''' Zero-based character positions in the C number that are overwritten when a V number is
    ''' entered; C_NO_FEATURE_1 also serves as the offset added to field positions in
    ''' EvaluatePresetValues.
    ''' </summary>
    Private Const C_NO_FEATURE_1 As Integer = 5
    Private Const C_NO_FEATURE_2 As Integer = 6
    Private Const C_NO_FEATURE_3 As Integer = 7
    Private Const C_NO_FEATURE_4 As Integer = 8
    Private Const C_NO_FEATURE_5 As Integer = 9

    ''' <summary>
    ''' Index into the function arguments of the number the user types; the preset blocks begin
    ''' right after it.
    ''' </summary>
    Private Const V_NO As Integer = 3
    ''' <summary>
    ''' Zero-based character positions in a 28-character V number that feed the C number.
    ''' </summary>
    Private Const V_NO_FEATURE_2 As Integer = 6
    Private Const V_NO_FEATURE_3 As Integer = 7
    Private Const V_NO_FEATURE_5 As Integer = 9
    Private Const V_NO_FEATURE_10 As Integer = 14
    Private Const V_NO_FEATURE_11 As Integer = 15
    Private Const V_NO_FEATURE_12 As Integer = 16

    'Structure Constants
    Private Const DETECT_STR_INDEX As Integer = 3

    ''' <summary>
    ''' Required input lengths; state 2 rejects a number shorter than the length for the current
    ''' detection kind.
    ''' </summary>
    Private Const V_NO_LENGTH As Integer = 28
    Private Const C_NO_LENGTH As Integer = 10

    ''' <summary>
    ''' Dictionary key of the instruction text, switched by StateChanged and resolved by
    ''' SetLanguage.
    ''' </summary>
    Private m_Instruction As String = "MSG_StartDetection"
    Private m_PrimalDetectValue As String

    ''' <summary>
    ''' SetLanguage and StateChanged do nothing until the parameterized constructor sets this at its
    ''' end, so labels and arguments are not touched before the translator and Conv_Number are set
    ''' up; the parameterless constructor never sets it.
    ''' </summary>
    Private m_ComponentsInitialized As Boolean = False
    Private m_PreviousState As Integer = 0
    Private m_Cancel As Boolean = False 'cancel flag
    Private m_method_active As Boolean = False
    Private m_NumberValid As Boolean = True


    Private Const FEATURE As Integer = 0
    Private Const FEATURE_VALUE As Integer = 1
    Private Const FEATURE_OFFSET As Integer = 5

    ''' <summary>
    ''' Chosen once in the constructor from the first argument's prefix; decides the required length
    ''' and whether edits propagate into the C number.
    ''' </summary>
    Private Enum DetectionType
        C_Number = 0
        V_Number = 1
    End Enum

    Private m_Detection As DetectionType
    ''' <summary>
    ''' Inclusive range of argument indexes holding preset blocks, scanned by EvaluatePresetValues.
    ''' </summary>
    Private m_StartIndex, m_StopIndex As Integer

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Designer-only constructor: with no arguments, m_ComponentsInitialized stays False, so state
    ''' and language handling stay inert.
    ''' </summary>
    Public Sub New()
        '
        ' This call is required by the Windows Form Designer.
        '
        InitializeComponent()
        '
        ' Add any initialization after the InitializeComponent() call.
        '
    End Sub

    Public Sub New(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        '
        ' This call is required by the Windows Form Designer.
        '
        InitializeComponent()
        '
        ' Add any initialization after the InitializeComponent() call.
        '

        m_PrimalDetectValue = a_args(V_NO).Value

        ' Mid is one-based, so this tests the first two characters; a value starting with "CG"
        ' selects V-number detection, anything else, including a shorter value, selects C-number
        ' detection.
        If (String.Compare(Mid(a_args(0).Value, 1, 2), "CG") = 0) Then
            m_Detection = DetectionType.V_Number
        Else
            m_Detection = DetectionType.C_Number
        End If

        ' The input control edits the V_NO argument directly.
        Conv_Number.AppEnv = AppEnvironment
        Conv_Number.FuncArg = FunctionArguments(V_NO)
        '--- set the string length of the structure number and make fields invisible
        Select Case m_Detection
            Case DetectionType.C_Number
                Conv_Number.StringLength = C_NO_LENGTH
            Case DetectionType.V_Number
                Conv_Number.StringLength = V_NO_LENGTH
        End Select

        '--- hide message and number control
        Lbl_Instruction.Visible = True
        ' Only the instruction is shown at start; the input appears in state 1 and the error label
        ' after a failed check.
        Conv_Number.Visible = False
        Lbl_Message.Visible = False

        ' Preset blocks start at index 4, right after the V_NO argument, and run to the last
        ' argument.
        m_StartIndex = V_NO + 1
        m_StopIndex = a_args.GetUpperBound(0)

        Translator.AddDictionaryFile("GDCLibDictionary")
        Translator.RegisterCtrl(Me.Conv_Number)
        Translator.RunTranslation(AppEnvironment.Language)

        ' Set before the SetLanguage call below so that call fills both labels.
        m_ComponentsInitialized = True

        SetLanguage(a_env.Language)
    End Sub
#End Region

#Region "Public methods"

    ''' <summary>
    ''' Both labels insert the V_NO argument's name as placeholder {0} of the translated texts.
    ''' </summary>
    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)

        If m_ComponentsInitialized Then
            'Translate the instruction and the message
            Me.Lbl_Instruction.Text = String.Format(Me.Translator.GetEntry(Me.m_Instruction), FunctionArguments(V_NO).Name)
            Me.Lbl_Message.Text = String.Format(Me.Translator.GetEntry("MSG_DT_ErrorMessage"), FunctionArguments(V_NO).Name)
        End If
    End Sub

    Protected Overrides Sub StateChanged(ByVal sender As JALDETO.GUI.Controls.CJaldetoButton, ByVal NewState As Integer)
        If m_ComponentsInitialized = True Then
            'Cancel state allows unguided navigation:
            If sender Is Me.CJaldetoProgressBar1.CancelButton Then 'the state change was triggered by the Cancel button
                m_Cancel = True
                m_method_active = False
                Me.Lbl_Message.Visible = False
                m_Instruction = "MSG_StartDetection"
                SetLanguage(AppEnvironment.Language)
            End If

            System.Diagnostics.Trace.WriteLine("Enter State " & Str(NewState))
            Select Case NewState
                Case C_STATE_INIT
                    m_method_active = False
                    m_Instruction = "MSG_StartDetection"
                    SetLanguage(AppEnvironment.Language)
                    Lbl_Message.Visible = False
                    Conv_Number.Visible = False

                Case C_STATE_1
                    m_Instruction = "MSG_InsertNumber"
                    SetLanguage(AppEnvironment.Language)
                    Conv_Number.Visible = True

                Case C_STATE_2
                    m_method_active = True
                    m_Cancel = False

                    '--- disable the back button while running
                    Me.CJaldetoProgressBar1.BackButton.Enabled = False
                    Me.CJaldetoProgressBar1.CancelButton.Enabled = True

                    ' OrElse skips the preset check when the number is too short, so for example a
                    ' 27-character V number goes straight back to state 1; Or still evaluates
                    ' m_NumberValid either way. EvaluatePresetValues writes preset values as it
                    ' matches blocks, so a failure on a later block leaves the values already
                    ' written for earlier blocks.
                    If ((FunctionArguments(V_NO).Value.Length < Conv_Number.StringLength OrElse Not EvaluatePresetValues(FunctionArguments(V_NO).Value, m_StartIndex, m_StopIndex)) Or Not m_NumberValid) Then
                        '--- Go back to State 1 if the length of the inserted number is less than the string length of the number
                        'Or if the found structure is not a match
                        Me.CJaldetoProgressBar1.State = C_STATE_1
                        Me.CJaldetoProgressBar1.CancelButton.Enabled = True
                        Me.Lbl_Message.Visible = True
                    Else
                        '--- a structure was found
                        'show information message to ask how to proceed with EPROM parameterization 
                        AppEnvironment.ShowMessage(Translator.GetEntry("MSG_WarningDeviceDetection"), Translator.GetEntry("CAP_DeviceDetection"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)

                        '--- change text for quit button
                        m_Instruction = "MSG_QuitCalibration_GDCLib"
                        SetLanguage(AppEnvironment.Language)
                        Conv_Number.Visible = False
                        Me.Lbl_Message.Visible = False

                        ' Raised after EvaluatePresetValues has written the preset values into the
                        ' arguments, so the host receives them.
                        Me.RaiseUpdateDataEvent()

                        '--- disable the cancel button
                        Me.CJaldetoProgressBar1.CancelButton.Enabled = False
                    End If
            End Select
            m_PreviousState = NewState
        End If
    End Sub

    Public Overrides Sub UpdateDataFromExternalControl(ByVal a_parameters() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.UpdateDataFromExternalControl(a_parameters, a_env)
    End Sub

    ''' <summary>
    ''' Reapplies the environment language after the base update so both labels match it.
    ''' </summary>
    Public Overrides Sub UpdateDataToExternalControl(ByVal a_parameters() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.UpdateDataToExternalControl(a_parameters, a_env)
        SetLanguage(a_env.Language)
    End Sub
#End Region

#Region "Utility methods"


    '--- This function compares the Structure of the inserted number with 
    '--- the structure numbers in the definition file
    Private Function EvaluatePresetValues(ByVal DetectStr As String, ByVal StartIndex As Integer, ByVal StopIndex As Integer) As Boolean
        '--- structure: the number of features, the number of fields, 
        '--- feature value is not assigned yet
        Dim CurrentIndex As Integer
        Dim PresetIndex As Integer
        Dim EndIndex As Integer
        Dim CurrentField As Integer
        Dim Features() As String
        Dim NumberSets As New ArrayList
        Dim ArraySplit() As String
        Dim Found As Boolean
        Dim CharFound As Boolean
        ' Preset block layout, starting at index P: P receives the chosen preset value, P+1 holds
        ' a header "count;n1;n2;...", then for each of the count candidates one argument with its
        ' integer preset value followed by n fields of text "pos;chars". If FunctionArguments is
        ' Nothing, the function falls through and returns the default False.
        If Not (FunctionArguments Is Nothing) Then
            Try
                'init indexes
                CurrentIndex = StartIndex
                While CurrentIndex < StopIndex
                    PresetIndex = CurrentIndex
                    CurrentIndex += 1
                    '--- load preset number string of offset and detection structure
                    Features = FunctionArguments(CurrentIndex).Value.Split(";")
                    CurrentIndex += 1
                    EndIndex = PresetIndex + 2
                    '--- calculate the end value with the features
                    For j As Integer = 0 To Features.Length - 1
                        ' Summing Features(0) too counts the one value argument per candidate; for
                        ' example header "2;1;3" gives EndIndex = P+2+2+1+3 = P+8: target, header,
                        ' value, one field, value, three fields.
                        EndIndex += CInt(Features(j))
                    Next
                    Found = False
                    ' Candidates are tried in order and the first whose fields all match wins; a
                    ' header with a count of 0 leaves Found False and fails the check.
                    For NumberIndex As Integer = 0 To CInt(Features(0)) - 1
                        '[v preset value]
                        CurrentField = FunctionArguments(CurrentIndex).IntValue
                        CurrentIndex += 1
                        '(1. number set)
                        NumberSets.Clear()
                        For FeatureIndex As Integer = 0 To CInt(Features(NumberIndex + 1)) - 1
                            'load detection structure of field
                            NumberSets.Add(FunctionArguments(CurrentIndex).Value)
                            CurrentIndex += 1
                        Next
                        Found = True
                        ' A candidate with zero fields has nothing to set Found False, so it
                        ' matches.
                        For NumberSetIndex As Integer = 0 To NumberSets.Count - 1
                            ArraySplit = CStr(NumberSets(NumberSetIndex)).Split(";")
                            'compare the structures
                            CharFound = False
                            For k As Integer = 0 To ArraySplit(1).Length - 1
                                'if a structure found go out from loop otherwise go on with the next
                                If (New String(DetectStr.ToCharArray(), CInt(ArraySplit(0)) - 1 + C_NO_FEATURE_1, 1) = New String(ArraySplit(1).ToCharArray(), k, 1)) Then
                                    CharFound = True
                                    Exit For
                                End If
                            Next
                            ' And does not short-circuit; remaining fields are still compared but
                            ' cannot restore a False.
                            Found = Found And CharFound
                        Next
                        '--- a structure was found
                        If Found Then
                            Exit For
                        End If
                    Next
                    '--- no structure matches
                    If Not Found Then
                        Return False
                    End If

                    '--- assign the preset value
                    FunctionArguments(PresetIndex).Value = CStr(CurrentField)
                    ' Jumping to EndIndex skips the candidates left unexamined after an early
                    ' match.
                    CurrentIndex = EndIndex
                End While
                ' True when every block matched, and also when the range holds no blocks at all.
                Return True
            Catch ex As Exception
                ' Any parse or index error in the definitions, such as a non-numeric header, ends
                ' with an error box and False, which sends state 2 back to state 1.
                AppEnvironment.ShowMessage("Error in hardware preset structure", "Detection Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Return False
            End Try
        End If
    End Function

#End Region


#Region "Event Methods"

    ''' <summary>
    ''' Copies the user's entry into the V_NO argument and, for V-number detection, keeps the C
    ''' number argument in step with it.
    ''' </summary>
    Private Sub Conv_Number_DataChangedByUser(ByVal Sender As JALDETO.GUI.Controls.CParameterControl) Handles Conv_Number.DataChangedByUser
        FunctionArguments(V_NO).Value = Sender.Value
        Lbl_Message.Visible = False

        Select Case m_Detection
            Case DetectionType.C_Number
                'currently not used                
            Case DetectionType.V_Number
                System.Diagnostics.Trace.WriteLine("v number was changed by user")
                m_NumberValid = True
                ' Only a complete 28-character V number is mapped; shorter entries leave the C
                ' number unchanged.
                If (FunctionArguments(V_NO).Value.Length = V_NO_LENGTH) Then
                    'transmitter type

                    Select Case FunctionArguments(V_NO).Value.Chars(V_NO_FEATURE_2)

                        Case "1"
                            ' Remove then Insert replaces exactly one character; Remove throws if
                            ' the C number is too short for the position, and position 9 below
                            ' needs at least 10 characters.
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_1, 1)
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_1, "8")

                        Case "4"
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_1, 1)
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_1, "G")


                        Case "A"
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_1, 1)
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_1, "1")

                        Case Else
                    End Select


                    'output
                    Select Case FunctionArguments(V_NO).Value.Chars(V_NO_FEATURE_5)

                        Case "5"
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_2, 1)
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_2, "1")

                        Case "6"
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_2, 1)
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_2, "1")

                        Case "7"
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_2, 1)
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_2, "1")

                        Case "8"
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_2, 1)
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_2, "1")

                        Case "H", "K", "L", "M"
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_2, 1)
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_2, "1")

                        Case "A"
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_2, 1)
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_2, "A")

                        Case "B"
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_2, 1)
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_2, "B")

                        Case "C"
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_2, 1)
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_2, "C")

                        Case "D"
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_2, 1)
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_2, "D")

                        Case "V"
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_2, 1)
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_2, "P")

                        Case "W"
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_2, 1)
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_2, "R")

                        Case "X"
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_2, 1)
                            FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_2, "S")

                        Case "E", "F", "G", "I", "J"

                        Case Else
                    End Select

                    ' V characters at indexes 14, 15 and 16 are copied unchanged into C positions
                    ' 7, 8 and 9.
                    FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_3, 1)
                    FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_3, FunctionArguments(V_NO).Value.Chars(V_NO_FEATURE_10))

                    FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_4, 1)
                    FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_4, FunctionArguments(V_NO).Value.Chars(V_NO_FEATURE_11))

                    FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Remove(C_NO_FEATURE_5, 1)
                    FunctionArguments(C_NO).Value = FunctionArguments(C_NO).Value.Insert(C_NO_FEATURE_5, FunctionArguments(V_NO).Value.Chars(V_NO_FEATURE_12))

                End If
        End Select

    End Sub
#End Region

End Class
End Namespace
