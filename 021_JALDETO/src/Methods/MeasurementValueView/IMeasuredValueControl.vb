Imports MIDETRA.DTM.PrivateFunctions

Namespace Methods.MeasurementValueView
    ''' <summary>
    ''' A view of one measured value, fed with its arguments by CMeasurementValue.
    ''' </summary>
    Public Interface IMeasuredValueControl
        ''' <summary>
        ''' Shows the values of the measured value's arguments.
        ''' </summary>
        Sub UpdateValues(ByVal a_FuncArgs() As IFunctionArgument)
        ''' <summary>
        ''' Shows that the last reading of the values failed.
        ''' </summary>
        Sub SetCommError()
        ''' <summary>
        ''' The dictionary that the view's texts come from.
        ''' </summary>
        ReadOnly Property TranslationFilename() As String
    End Interface
End Namespace
