' Validation and helper functions that receive an array of function arguments and an application
' environment and answer with a Boolean. Most check one condition on the arguments, show a
' translated or argument-supplied message through the environment when it fails, and return False.
' Exceptions are caught where a Try exists, reported, and also turned into False.
' GDCParameterValidation walks a marker-delimited parameter list, evaluates each parameter's
' dependency lines against selector values, and sets or clears that parameter's visible tree flag.
' SetFlag and ValidateCNumber also write back into the arguments.
Imports MIDETRA.DTM.PrivateFunctions
Imports JALDETO.GUI
Imports System.Windows.Forms

Namespace Tools
''' <summary>
''' Class provides validation functions
''' </summary>
Public Class CValidation

    Private Const SELECTOR_ID As Integer = 0
    Private Const SELECTOR_VALUE As Integer = 1
    ''' <summary>
    ''' Checks HART parameters 
    ''' </summary>
    Public Shared Function IsCorrectHARTRevision(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
        ' DefaultValue and Value both pass through CInt, so non-numeric text throws and, with no
        ' Try here, reaches the caller. The check fails only when the default exceeds the current
        ' value: default 7 with value 5 gives False, while 7 with 7 or 8 gives True. The
        ' translator is built only on this failing path.
        If (CInt(a_args(0).DefaultValue) > CInt(a_args(0).Value)) Then
            Dim translator As New CJaldetoPrivateGUITranslator(a_env)
            translator.AddDictionaryFile("GDCLibDictionary")
            translator.RunTranslation(a_env.Language)
            a_env.ShowMessage(translator.GetEntry("MSG_InvalidDeviceType"), translator.GetEntry("CAP_InvalidDeviceType"), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error, Windows.Forms.MessageBoxDefaultButton.Button1)
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Function compares C-Numbers and shows a message if necessary
    ''' </summary>
    Public Shared Function ValidateCNumber(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
        Try

            ' The translator is created before the action check, so it is built even when no
            ' message follows.
            Dim translator As New CJaldetoPrivateGUITranslator(a_env, "GDCLibDictionary", False)
            translator.RunTranslation(a_env.Language)

            ' Only while a device is being edited must the two arguments already agree. In any
            ' other action a_args(0) is copied into a_args(1) and the call succeeds, so a later
            ' edit compares against the value stored then.
            If (a_env.CurrentAction = TCurrentAction.actEDIT_DEVICE) Then
                If (a_args(0).Value <> a_args(1).Value) Then
                    a_env.ShowMessage(translator.GetEntry("MSG_InvalidDeviceType"), _
                                                translator.GetEntry("CAP_InvalidDeviceType"), _
                                                Windows.Forms.MessageBoxButtons.OK, _
                                                Windows.Forms.MessageBoxIcon.Error, _
                                                Windows.Forms.MessageBoxDefaultButton.Button1)
                    Return False
                End If
                Return True
            End If

            a_args(1).Value = a_args(0).Value
            Return True

        Catch ex As Exception
            Dim funcName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            Dim msg As String = "An Exception occured in Function " + funcName + ControlChars.NewLine + _
                                "Source:  " + ex.Source + ControlChars.NewLine + _
                                "Message: " + ex.Message
            a_env.ShowMessage(msg, ("Exception occured in Function " + funcName), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Function validates the parameters given by the first function arguments against the given selectors (2.argument) and depedency values (2. depencencyvalue ; [max 20])
    ''' </summary>
    ''' <param name="a_args">list of function arguments</param>
    ''' <param name="a_env">AppEnvironment</param>
    ''' <returns>Boolean true once when the parameter is validated successfully</returns>
    Public Shared Function GDCParameterValidation(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
        ' When both markers are absent, ArgIndex gives 0 for each and the loop below runs from 1
        ' to -1, adding no selectors.
        Dim Selectors As New Collection
        Dim translator As New CJaldetoPrivateGUITranslator(a_env, "GDCLibDictionary", False)
        translator.RunTranslation(a_env.Language)

        'Fill Selector with Map
        For i As Integer = ArgIndex(a_args, "SELECTOR_START") + 1 To ArgIndex(a_args, "SELECTOR_END") - 1
            Selectors.Add(a_args(i))
        Next
        Try
            ' After PARAMETER_START, each parameter argument is followed by zero or more
            ' dependency lines whose ID is empty, and PARAMETER_END closes the list. Whenever this
            ' loop tests j, it points at the next parameter or at the end marker.
            Dim j As Integer = ArgIndex(a_args, "PARAMETER_START") + 1
            Do While (a_args(j).Value <> "PARAMETER_END")

                Dim bValid As Boolean = True
                Dim arg As IFunctionArgument
                arg = a_args(j)
                ' m keeps the parameter's position, because j moves on through its dependency
                ' lines before the flag is written.
                Dim m As Integer = j
                j += 1
                Try
                    ' VB's And does not short-circuit, so both ID and Value of a_args(j) are read
                    ' on every test. The loop stops at the next argument with a non-empty ID or at
                    ' PARAMETER_END.
                    Do While ((System.String.Compare(a_args(j).ID, "") = 0) And _
                              (System.String.Compare(a_args(j).Value, "PARAMETER_END") <> 0))
                        Dim Dependency_Tab() As String
                        Dim Values() As String
                        ' A dependency line reads SelectorID;v1,v2,... and holds when that
                        ' selector's IntValue is one of the values. A line lacking ';' or holding
                        ' non-numeric text throws and ends the whole call with False through the
                        ' Catch below.
                        Dependency_Tab = a_args(j).Value.Split(";")
                        Values = Dependency_Tab(1).Split(",")
                        Dim bFound As Boolean = False
                        For Each selector As IFunctionArgument In Selectors
                            If selector.ID = Dependency_Tab(0) Then
                                Dim fits As Boolean = False
                                For k As Integer = 0 To Values.Length - 1
                                    If selector.IntValue = CInt(Values(k)) Then
                                        fits = True
                                        Exit For
                                    End If
                                Next
                                ' bValid can only go from True to False for this parameter, so one
                                ' failing line is enough to hide it.
                                bValid = bValid And fits
                                j += 1
                                bFound = True
                                Exit For
                            End If
                        Next
                        ' An unknown selector shows a message and is skipped without affecting
                        ' bValid.
                        If bFound = False Then
                            j += 1
                            a_env.ShowMessage(String.Format(translator.GetEntry("MSG_SelectorNotFound"), Dependency_Tab(0).ToString), _
                                               translator.GetEntry("CAP_DTMMasterDataBaseError"), _
                                               Windows.Forms.MessageBoxButtons.OK, _
                                               Windows.Forms.MessageBoxIcon.Error, _
                                               Windows.Forms.MessageBoxDefaultButton.Button1)
                        End If

                        Try
                            ' Once bValid is False, the remaining dependency lines of this
                            ' parameter are skipped without evaluation; while it is True this loop
                            ' does nothing. Example: with selectors A=2 and B=5, the lines "A;1,2"
                            ' then "B;3" are both evaluated and end False, whereas with "B;3"
                            ' first, "A;1,2" is skipped.
                            Do While ((System.String.Compare(a_args(j).ID, "") = 0) And _
                                        (System.String.Compare(a_args(j).Value, "PARAMETER_END") <> 0) And _
                                        (bValid = False))

                                j += 1
                            Loop
                        Catch ex As Exception
                            Dim funcName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                            Dim msg As String = "Error: Search next parameter from table" + ControlChars.NewLine + _
                                                "Source:  " + ex.Source + ControlChars.NewLine + _
                                                "Message: " + ex.Message
                            a_env.ShowMessage(msg, ("Exception occured in Function " + funcName), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                            Return False
                        End Try
                    Loop
                Catch ex As Exception
                    Dim funcName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
                    Dim msg As String = "Error: Test versus single dependency" + ControlChars.NewLine + _
                                        "Source:  " + ex.Source + ControlChars.NewLine + _
                                        "Message: " + ex.Message
                    a_env.ShowMessage(msg, ("Exception occured in Function " + funcName), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    Return False
                End Try

                ' Only tiVisible is set or cleared, and other tree-item flags are kept. A
                ' parameter with no dependency lines stays visible.
                If (bValid = True) Then
                    a_args(m).TreeItemFlags = a_args(m).TreeItemFlags Or TTreeItemFlags.tiVisible
                Else
                    a_args(m).TreeItemFlags = a_args(m).TreeItemFlags And (Not TTreeItemFlags.tiVisible)
                End If
            Loop
            ' True once every parameter up to PARAMETER_END has had its visible flag set or
            ' cleared, however many of them were hidden.
            Return True
        Catch ex As Exception
            ' Any failure returns False, but tree flags already written for earlier parameters
            ' stay as they were set.
            Dim funcName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            Dim msg As String = "Error: Validate parameter dependencies" + ControlChars.NewLine + _
                                "Source:  " + ex.Source + ControlChars.NewLine + _
                                "Message: " + ex.Message
            a_env.ShowMessage(msg, "An Exception occured in Function gdc.Tools.CValidation.GDCParameterValidation", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Checks license of function argument
    ''' </summary>
    Public Shared Function FunctionAllowed(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
        Try
            ' An empty a_args(0) blocks the function. a_args(1) is the message text and a_args(2)
            ' its caption, both shown as given without translation.
            If (a_args(0).Value = String.Empty) Then
                a_env.ShowMessage(a_args(1).Value, a_args(2).Value, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Windows.Forms.MessageBoxDefaultButton.Button1)
                Return False
            End If

            Return True
        Catch ex As Exception
            Dim funcName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            Dim msg As String = "An Exception occured in Function " + funcName + ControlChars.NewLine + _
                                "Source:  " + ex.Source + ControlChars.NewLine + _
                                "Message: " + ex.Message
            a_env.ShowMessage(msg, ("Exception occured in Function " + funcName), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Checks function arguments by ints 
    ''' </summary>
    ''' <param name="a_args">Function argument</param>
    Public Shared Function FunctionAllowed2(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
        Try
            ' Only the exact value 1 allows the function. 0, 2 or any other value shows the
            ' message from a_args(1) and a_args(2) and returns False.
            If a_args(0).IntValue = 1 Then Return True

            a_env.ShowMessage(a_args(1).Value, a_args(2).Value, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Windows.Forms.MessageBoxDefaultButton.Button1)
            Return False

        Catch ex As Exception
            Dim funcName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            Dim msg As String = "An Exception occured in Function " + funcName + ControlChars.NewLine + _
                                "Source:  " + ex.Source + ControlChars.NewLine + _
                                "Message: " + ex.Message
            a_env.ShowMessage(msg, ("Exception occured in Function " + funcName), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' sets the bit given by the second argument in the value of the first argument
    ''' </summary>
    Public Shared Function SetFlag(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment) As Boolean
        ' The ^ operator works in Double, so 2 ^ n is exact for bit positions 0 to 30; for
        ' example, bit 3 gives 8 and turns 1 into 9. Position 31 or above overflows CInt and, with
        ' no Try here, throws to the caller. A negative position gives a fraction that CInt rounds
        ' to 0, leaving the value unchanged. When no exception occurs the result is True.
        Dim OneBit As Integer = CInt(2 ^ a_args(1).IntValue)
        a_args(0).IntValue = a_args(0).IntValue Or OneBit
        Return True
    End Function
    ''' <summary>
    ''' validation function to check WriteProtection of a field
    ''' </summary>
    Public Shared Function CheckCTProtection(ByVal a_args() As MIDETRA.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As MIDETRA.DTM.PrivateFunctions.IAppEnvironment) As Boolean
        Try
            'check edit
            Dim translator As JALDETO.GUI.CJaldetoPrivateGUITranslator = New JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env, "GDCLibDictionary", False)
            translator.RunTranslation(a_env.Language)
            ' The check applies only in edit-device mode; in every other action the call returns
            ' True.
            If (a_env.CurrentAction = MIDETRA.DTM.PrivateFunctions.TCurrentAction.actEDIT_DEVICE) Then
                ' Tests the bit of value 128 in a_args(0): 130 and 255 block the edit, while 127
                ' and 0 do not.
                If ((a_args(0).IntValue And 128) = 128) Then
                    a_env.ShowMessage(translator.GetEntry("MSG_CTLock"), translator.GetEntry("CAP_CTLock"), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information, Windows.Forms.MessageBoxDefaultButton.Button1)
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            Dim funcName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            Dim msg As String = "An Exception occured in Function " + funcName + ControlChars.NewLine + _
                                "Source:  " + ex.Source + ControlChars.NewLine + _
                                "Message: " + ex.Message
            a_env.ShowMessage(msg, ("Exception occured in Function " + funcName), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the first index whose Value equals ParamValue, or 0 when none does, which is the
    ''' same result as a match at index 0.
    ''' </summary>
    Private Shared Function ArgIndex(ByVal a_args() As IFunctionArgument, ByVal ParamValue As String) As Integer
        For i As Integer = 0 To a_args.Length - 1
            If a_args(i).Value = ParamValue Then
                ArgIndex = i
                Exit For
            End If
        Next
    End Function
End Class
End Namespace
