' Describes a function call by integer function and node ids and an online flag.
Option Strict On
Option Explicit On

Namespace Remoting
''' <summary>
''' Nur zu Informationszwecken
''' </summary>
Public Interface IGUIFunctionCall
    ReadOnly Property FunctionId() As Integer
    ReadOnly Property NodeId() As Integer
    ReadOnly Property IsOnline() As Boolean
End Interface
End Namespace
