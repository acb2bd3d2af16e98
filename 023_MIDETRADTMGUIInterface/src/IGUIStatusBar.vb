Option Strict On
Option Explicit On 

Public Interface IGUIStatusBar
    ''' <summary>
    ''' This is a Default property, so callers can write bar(i) instead of bar.Panel(i).
    ''' </summary>
    Default ReadOnly Property Panel(ByVal aIndex As Integer) As Object
End Interface
