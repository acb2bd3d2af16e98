' Reports the instance dataset state, the data source state and a foreign-lock flag, and lets a
' client function id lock or unlock the data.
Option Strict On
Option Explicit On

Namespace Remoting
''' <summary>
''' Zustands-Beschreibung
''' </summary>
''' <remarks>
''' - DatasField
''' - Event
''' </remarks>
Public Interface IGUIDataState
    ReadOnly Property InstanceDataSetState() As InstanceDataSetStates
    ReadOnly Property DataSourceState() As DataSourceStates
    ReadOnly Property IsForeignLocked() As Boolean

    Function LockData(ByVal aClientFunctionId As String) As Boolean
    Function UnlockData(ByVal aClientFunctionId As String) As Boolean
End Interface
End Namespace
