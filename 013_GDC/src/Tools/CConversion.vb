Imports System.Globalization
Imports MIDETRA.DTM.PrivateFunctions

Namespace Tools
''' <summary>
''' Conversion factors for values whose unit follows a device parameter (CParameterControl's
''' conversion method).
''' </summary>
Public Class CConversion

    ''' <summary>
    ''' The factor from a temperature in the device's base unit to the unit whose code a_args(0)
    ''' holds: the reciprocal of the unit's Factor in the DTM's table UNIT_CONVERSION (a value times
    ''' Factor is the value in the base unit), 1 for a unit the table lacks. a_args(1) is the edit
    ''' of the value, which the factor does not depend on.
    ''' </summary>
    Public Shared Function TemperatureConversion(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Double
        Dim table(,) As String = a_env.GetRawTable(JALDETO.Conversion.CUnitConversion.UNIT_TABLE)
        Dim columns As New List(Of String)
        For column As Integer = 0 To table.GetUpperBound(1)
            columns.Add(table(0, column))
        Next
        For row As Integer = 1 To table.GetUpperBound(0)
            If table(row, columns.IndexOf("UnitCode")) = a_args(0).IntValue.ToString(CultureInfo.InvariantCulture) Then
                Return 1 / Double.Parse(table(row, columns.IndexOf("Factor")), CultureInfo.InvariantCulture)
            End If
        Next
        Return 1
    End Function
End Class
End Namespace
