Namespace Global.MIDETRA.DTM.Model.DataBinding

''' <summary>
''' The binding states of a parameter as the GUI shows them.
''' </summary>
Public Enum ParameterState
  None
End Enum

Public Enum ParameterSource
  None
End Enum

Public Enum ParameterStyle
  None
End Enum

''' <summary>
''' What IGUIDataControl.UpdateData is asked to do.
''' </summary>
Public Enum UpdateDataAction
  None
End Enum

End Namespace
