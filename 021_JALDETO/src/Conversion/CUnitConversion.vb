Imports System.Globalization
Imports MIDETRA.DTM.PrivateFunctions

Namespace Conversion
    ''' <summary>
    ''' Converts values into a newly selected unit, as a DTM function: argument 0 holds the code
    ''' of the unit the values are in, argument 1 the code of the selected unit, the arguments
    ''' after them the values. The units are the rows of the DTM's table UNIT_TABLE (columns
    ''' UnitCode and Factor: a value times Factor is the value in the base unit). Afterwards
    ''' argument 0 holds the selected unit. False when a unit is not in the table.
    ''' </summary>
    Public Class CUnitConversion

        Public Const UNIT_TABLE As String = "UNIT_CONVERSION"
        Private Const PREVIOUS_UNIT As Integer = 0
        Private Const SELECTED_UNIT As Integer = 1
        Private Const FIRST_VALUE As Integer = 2

        Public Shared Function DoUnitConversion(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            Return ConvertValues(a_args, a_env, False)
        End Function

        ''' <summary>
        ''' After an upload the values are in the selected unit already: only argument 0 takes it.
        ''' </summary>
        Public Shared Function DoUnitConversionAfterUpload(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            a_args(PREVIOUS_UNIT).IntValue = a_args(SELECTED_UNIT).IntValue
            Return True
        End Function

        ''' <summary>
        ''' With a_WithOffset the column Offset is added after the factor: a value times Factor
        ''' plus Offset is the value in the base unit.
        ''' </summary>
        Friend Shared Function ConvertValues(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment, ByVal a_WithOffset As Boolean) As Boolean
            If a_args(PREVIOUS_UNIT).IntValue = a_args(SELECTED_UNIT).IntValue Then Return True
            Dim table(,) As String = a_env.GetRawTable(UNIT_TABLE)
            Dim fromUnit() As Double = UnitScale(table, a_args(PREVIOUS_UNIT).IntValue, a_WithOffset)
            Dim toUnit() As Double = UnitScale(table, a_args(SELECTED_UNIT).IntValue, a_WithOffset)
            If fromUnit Is Nothing OrElse toUnit Is Nothing Then Return False
            For i As Integer = FIRST_VALUE To a_args.Length - 1
                Dim baseValue As Double = a_args(i).DoubleValue * fromUnit(0) + fromUnit(1)
                a_args(i).Value = ((baseValue - toUnit(1)) / toUnit(0)).ToString("R", CultureInfo.InvariantCulture)
            Next
            a_args(PREVIOUS_UNIT).IntValue = a_args(SELECTED_UNIT).IntValue
            Return True
        End Function

        ''' <summary>
        ''' Factor and offset of the unit, or Nothing when the table (row 0: the column names) has
        ''' no row for it.
        ''' </summary>
        Public Shared Function UnitScale(ByVal a_Table(,) As String, ByVal a_UnitCode As Integer, ByVal a_WithOffset As Boolean) As Double()
            Dim columns As New List(Of String)
            For column As Integer = 0 To a_Table.GetUpperBound(1)
                columns.Add(a_Table(0, column))
            Next
            For row As Integer = 1 To a_Table.GetUpperBound(0)
                If a_Table(row, columns.IndexOf("UnitCode")) = a_UnitCode.ToString(CultureInfo.InvariantCulture) Then
                    Dim offset As Double = 0
                    If a_WithOffset Then offset = Double.Parse(a_Table(row, columns.IndexOf("Offset")), CultureInfo.InvariantCulture)
                    Return New Double() {Double.Parse(a_Table(row, columns.IndexOf("Factor")), CultureInfo.InvariantCulture), offset}
                End If
            Next
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' CUnitConversion for units that differ by an offset too (table column Offset).
    ''' </summary>
    Public Class CUnitConversionFactorOffset

        Public Shared Function DoUnitConversion(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            Return CUnitConversion.ConvertValues(a_args, a_env, True)
        End Function

        Public Shared Function DoUnitConversionAfterUpload(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            Return CUnitConversion.DoUnitConversionAfterUpload(a_args, a_env)
        End Function
    End Class
End Namespace
