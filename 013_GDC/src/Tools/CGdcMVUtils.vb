' Scans a flat argument list, delimited by marker strings, to decide which groups of measured
' values apply under the current selector values. ValidMeasuredValues first collects the selector
' arguments between SELECTOR_START and SELECTOR_END. It then walks each dependency block between
' MV_START and MV_END, and for every block whose conditions all hold it appends the eight
' arguments after MEAS_VALUE_START together with their positions. ListAvailable and ArgIndex
' locate the markers by comparing argument values.
Imports MIDETRA.DTM.PrivateFunctions
Imports JALDETO.GUI

Namespace Tools
Friend Class CGdcMVUtils

    ''' <summary>
    ''' Number of consecutive arguments taken for each accepted measured-value group.
    ''' </summary>
    Private Const STRUCT_LENGTH As Integer = 8

    Private Const SELECTOR_ID As Integer = 0
    Private Const SELECTOR_VALUE As Integer = 1

    ''' <summary>
    ''' Pairs a chosen argument with its position in a_args; ArgIndex stays 0 unless it is set.
    ''' </summary>
    Friend Class StartArgs
        Dim m_ValidArg As IFunctionArgument
        Dim m_Arg_Index As Integer
        Public Property ValidArg() As IFunctionArgument
            Get
                Return m_ValidArg
            End Get
            Set(ByVal value As IFunctionArgument)
                m_ValidArg = value
            End Set
        End Property

        Public Property ArgIndex() As Integer
            Get
                Return m_Arg_Index
            End Get
            Set(ByVal value As Integer)
                m_Arg_Index = value
            End Set
        End Property

    End Class
    ''' <summary>
    ''' Returns a set of Measured Values which shall be handled within the Setups (Trim, test UTs)
    ''' </summary>
    ''' <param name="a_args">Complete List of  FunctionArguments </param>
    ''' <param name="a_env">AppEnvironment</param>
    ''' <param name="Translator">CJaldetoPrivateGUITranslator to retrieve Error-Messages</param>
    ''' <returns>StartArgs() ( see Class StartArgs() )</returns>
    Friend Shared Function ValidMeasuredValues(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment, _
                                               ByVal Translator As CJaldetoPrivateGUITranslator) As StartArgs()
        Dim Selectors As New Collection
        Dim i As Integer
        ' Element 0 always holds a_args(0) with index 0, and groups start at element 1. The first
        ' accepted group fills elements 1 to 8, and the second fills 9 to 16.
        Dim colMeasuredValues(0) As StartArgs
        colMeasuredValues(0) = New StartArgs

        colMeasuredValues(0).ValidArg = a_args(0)
        'Fill Selector with Map
        If ListAvailable(a_args, "SELECTOR_START") Then
            ' Each bound is looked up once when the For starts, and every argument strictly
            ' between the two markers becomes a selector.
            For i = ArgIndex(a_args, "SELECTOR_START") + 1 To ArgIndex(a_args, "SELECTOR_END") - 1
                Selectors.Add(a_args(i))
            Next
        End If
        'Look for all Measured Values with matching with the Dependency !!!!
        i = ArgIndex(a_args, "MV_START") + 1
        ' MV_END's index is looked up again on each pass. The walk ends only when i lands exactly
        ' on it, which the inner scans below ensure by stopping at MV_END.
        Do While i <> ArgIndex(a_args, "MV_END")
            Dim bGlobal As Boolean = True

            ' Steps over the entry in front of the dependency lines: on the first pass this is the
            ' one after MV_START, and later it is the DEPENDENCY_START marker where the last scan
            ' stopped.
            i += 1
            Dim bFound As Boolean
            Dim itm() As String
            Dim Valarry() As String
            Do While a_args(i).Value <> "DEPENDENCY_END"
                ' Each dependency line has the form SelectorID;v1,v2,... and holds when that
                ' selector's IntValue equals one of the listed numbers. For example, with selector
                ' X at 3, "X;1,3" holds and "X;1,2" fails. A line without ';' or with a
                ' non-numeric value throws, and nothing in this method catches the exception.
                itm = a_args(i).Value.Split(";")
                Valarry = itm(1).Split(",")
                bFound = False
                For Each Arg As IFunctionArgument In Selectors
                    If Arg.ID = itm(0) Then
                        Dim bValid As Boolean = False
                        For j As Integer = 0 To Valarry.Length - 1
                            If (Arg.IntValue = CInt(Valarry(j))) Then
                                bValid = True
                                Exit For
                            End If
                        Next
                        bGlobal = bGlobal And bValid
                        i += 1
                        bFound = True
                        Exit For
                    End If
                Next
                ' An unknown selector ID only triggers a message and leaves bGlobal unchanged, so
                ' the block can still be accepted.
                If bFound = False Then
                    i += 1
                    a_env.ShowMessage(String.Format(Translator.GetEntry("MSG_SelectorNotFound"), itm(0).ToString), _
                                                Translator.GetEntry("CAP_DTMMasterDataBaseError"), _
                                                Windows.Forms.MessageBoxButtons.OK, _
                                                Windows.Forms.MessageBoxIcon.Error, _
                                                Windows.Forms.MessageBoxDefaultButton.Button1)

                End If
            Loop

            ' Every line must hold; a single failing line drops the whole block's measured values.
            If bGlobal Then
                Do While ((a_args(i).Value <> "MEAS_VALUE_START") And (a_args(i).Value <> "MV_END"))
                    i += 1
                Loop
                i += 1
                Dim ub As Integer


                If Not colMeasuredValues Is Nothing Then
                    ' The array grows by exactly STRUCT_LENGTH, from length 1 to 9 and then to 17,
                    ' and ReDim Preserve keeps the earlier entries.
                    ub = colMeasuredValues.Length + STRUCT_LENGTH - 1
                Else
                    ub = STRUCT_LENGTH - 1
                End If

                ReDim Preserve colMeasuredValues(ub)
                Dim j As Integer
                For j = 0 To STRUCT_LENGTH - 1
                    colMeasuredValues(colMeasuredValues.Length - STRUCT_LENGTH + j) = New StartArgs
                    colMeasuredValues(colMeasuredValues.Length - STRUCT_LENGTH + j).ValidArg = a_args(i + j)
                    colMeasuredValues(colMeasuredValues.Length - STRUCT_LENGTH + j).ArgIndex = i + j
                Next
            End If

            'while there are more dependencies in the MV_Section
            Do While ((a_args(i).Value <> "DEPENDENCY_START") And (a_args(i).Value <> "MV_END"))
                i += 1
            Loop
        Loop

        Return colMeasuredValues
    End Function

    ''' <summary>
    ''' Returns True when any argument's Value equals ListName; with no match the result keeps its
    ''' default False.
    ''' </summary>
    Friend Shared Function ListAvailable(ByVal a_args() As IFunctionArgument, ByVal ListName As String) As Boolean
        For i As Integer = 0 To a_args.Length - 1
            If a_args(i).Value = ListName Then
                ListAvailable = True
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns the first index whose Value equals ArgsVal. With no match it returns 0, which cannot
    ''' be told apart from a match at index 0.
    ''' </summary>
    Friend Shared Function ArgIndex(ByVal a_args() As IFunctionArgument, ByVal ArgsVal As String) As Integer

        For i As Integer = 0 To a_args.Length - 1
            If a_args(i).Value = ArgsVal Then
                ArgIndex = i
                Exit For
            End If
        Next

    End Function
End Class
End Namespace
