' Static helpers that take an array of function arguments and an application environment and
' return a Boolean or a string. Two of them load a data model XML, find the row of a named table
' whose Value column matches one argument, and use that row's index to pick a slot among the
' arguments from index 3 onward. They then copy in opposite directions between that slot and
' argument 2. The others clear a modified flag, group a string into blocks of four characters, and
' test a year for leap status. Errors in the argument-based helpers are caught and turned into
' False or an empty string, with a message box for all but the grouping helper.
Imports IXRIRIO.TurboDataSet
Imports MIDETRA.DTM.PrivateFunctions
Imports System.IO
Imports System.Windows.Forms
Namespace Tools
''' <exclude />
Public Class CGDCDataModelUtils
    ''' <summary>
    ''' a_args(0) holds the key, a_args(1) the table name, a_args(2) the target, and a_args(3 + j)
    ''' one source per table row. For example, if the key matches the Value cell of row 2, a_args(5)
    ''' is copied into a_args(2). If no row matches, nothing is copied and True is still returned; a
    ''' missing file or any exception, such as a missing slot, gives False.
    ''' </summary>
    Public Shared Function CopyDependentValue(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
        Try
            ' A fresh data set is read from disk on every call; nothing is kept between calls.
            Dim dm As New CTurboDataSet()

            ' The model is first looked for under the application path, then one directory above
            ' it. The call stops with a message only when both are absent.
            Dim dmXml As String = a_env.AppPath & "\XMLData\DTMDataModel.xml"

            If System.IO.File.Exists(dmXml) Then
                dm.readXml(dmXml)
            Else
                dmXml = a_env.AppPath & "\..\XMLData\DTMDataModel.xml"

                If System.IO.File.Exists(dmXml) Then
                    dm.readXml(dmXml)
                Else
                    a_env.ShowMessage("DataModel.xml not found!", "Error in Function GDCLib.Functions.CopyDependentValue", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                    Return False
                End If
            End If

            Dim t As CTurboDataTable = dm.getTable(a_args(1).Value)

            Dim rowCount As Integer = t.getRowCount()
            ' Rows are compared on the Value column only, and the row's index, not any other cell,
            ' decides which argument slot is used.
            Dim i As Integer = t.indexOfColumn("Value")

            For j As Integer = 0 To rowCount - 1 Step 1
                If t.getItem(i, j) = a_args(0).Value Then
                    a_args(2).Value = a_args(3 + j).Value
                    ' Only the first matching row is used, so a duplicate key further down the
                    ' table never reaches a later slot.
                    Exit For
                End If
            Next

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
    ''' This function is used if an ENUM 
    ''' </summary>
    Public Shared Function CopyValueToDependentObject(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
        ' Mirror of CopyDependentValue with the same file and row lookup. Here a_args(2) is
        ' written into the slot a_args(3 + j) of the matching row; for example, a match on row 0
        ' overwrites a_args(3), and all other slots are left untouched.
        Try
            Dim dm As New CTurboDataSet()

            Dim dmXml As String = a_env.AppPath & "\XMLData\DTMDataModel.xml"

            If System.IO.File.Exists(dmXml) Then
                dm.readXml(dmXml)
            Else
                dmXml = a_env.AppPath & "\..\XMLData\DTMDataModel.xml"

                If System.IO.File.Exists(dmXml) Then
                    dm.readXml(dmXml)
                Else
                    a_env.ShowMessage("DataModel.xml not found!", "Error in Function GDCLib.Functions.CopyDependentValue", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                    Return False
                End If
            End If

            Dim t As CTurboDataTable = dm.getTable(a_args(1).Value)

            Dim rowCount As Integer = t.getRowCount()
            Dim i As Integer = t.indexOfColumn("Value")

            For j As Integer = 0 To rowCount - 1 Step 1
                If t.getItem(i, j) = a_args(0).Value Then
                    a_args(3 + j).Value = a_args(2).Value
                    Exit For
                End If
            Next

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
    ''' Only the acModified bit of a_args(0) is cleared, and every other flag is kept. The
    ''' result is "" on success and on error alike.
    ''' </summary>
    Public Shared Function ResetModifiedFlag(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String

        Try

            ' The test leaves ParameterFlags unassigned when the bit is already clear, so no write
            ' happens in that case.
            If ((a_args(0).ParameterFlags And TParameterFlags.acModified) = TParameterFlags.acModified) Then

                a_args(0).ParameterFlags = a_args(0).ParameterFlags And (Not TParameterFlags.acModified)
            End If

            Return ""
        Catch ex As Exception
            Dim funcName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            Dim msg As String = "An Exception occured in Function " + funcName + ControlChars.NewLine + _
                                "Source:  " + ex.Source + ControlChars.NewLine + _
                                "Message: " + ex.Message
            a_env.ShowMessage(msg, ("Exception occured in Function " + funcName), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' When a_args(0).IntValue is nonzero, the string in a_args(1) gets a space after every fourth
    ''' character but never at the end; otherwise the result is empty. The loop inserts at i + 4 and
    ''' then steps over the new space, so "ABCDEFGHIJ" becomes "ABCD EFGH IJ" and "ABCDEFGH" becomes
    ''' "ABCD EFGH". Any exception, for example from a missing argument, yields an empty string.
    ''' </summary>
    Public Shared Function ByteArrayToHexString(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String

        If (a_args(0).IntValue <> 0) Then
            Try
                Dim s As String = a_args(1).Value
                Dim i As Integer = 0
                Do While (s.Length - i > 4)
                    i += 4
                    s = s.Insert(i, " ")
                    i += 1
                Loop
                Return s
            Catch ex As Exception
                Return ""
            End Try
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' And binds tighter than Or, so the test reads (divisible by 4 and not by 100) or divisible by
    ''' 400. As a result, 2024 and 2000 give True, while 1900 and 2023 give False.
    ''' </summary>
    Public Shared Function leap_year(ByVal Jahreszahl As Integer) As Boolean

        If ((Jahreszahl Mod 4 = 0) And (Jahreszahl Mod 100 <> 0) Or (Jahreszahl Mod 400 = 0)) Then
            leap_year = True
        Else
            leap_year = False
        End If

    End Function
End Class
End Namespace
