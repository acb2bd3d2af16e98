Imports MIDETRA.DTM.PrivateFunctions

Namespace Tools
''' <summary>
''' Conversions (factor and offset) of values whose unit follows a device parameter
''' (CParameterControl's conversion method).
''' </summary>
Public Class CConversion

    ''' <summary>
    ''' Factor and offset from a temperature in the device's base unit to the unit whose code
    ''' a_args(0) holds (the value times the factor plus the offset), from the unit's Factor and
    ''' Offset in the DTM's table UNIT_CONVERSION (a value times Factor plus Offset is the value in
    ''' the base unit); {1, 0} for a unit the table lacks. a_args(1) is the edit of the value, which
    ''' the conversion does not depend on.
    ''' </summary>
    Public Shared Function TemperatureConversion(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Double()
        Dim scale() As Double = JALDETO.Conversion.CUnitConversion.UnitScale(a_env.GetRawTable(JALDETO.Conversion.CUnitConversion.UNIT_TABLE), a_args(0).IntValue, True)
        If scale Is Nothing Then Return New Double() {1, 0}
        Return New Double() {1 / scale(0), -scale(1) / scale(0)}
    End Function
End Class
End Namespace
