' Describes a tree separator. Its default UiLabel property and its tooltip both depend on the
' viewing node.
Option Strict On
Option Explicit On

Namespace Remoting
Public Interface IGUISeparator
    ReadOnly Property Name() As String
    ReadOnly Property Label() As String
    Default ReadOnly Property UiLabel(ByVal aNode As IGUINavigationNode) As String
    ReadOnly Property Help() As String
    ReadOnly Property ToolTipText(ByVal aNode As IGUINavigationNode) As String
End Interface
End Namespace
