' VIEW and VIEW_OPTION equal the default arguments of IsControl and ControlViewOption on
' IGUINavigationNode.
Option Strict On
Option Explicit On

Namespace Remoting.DirectoryTable
    Public Module ViewColumns
        Public Const VIEW As String = "View"
        Public Const VIEW_IDENTAREASPECIFIC As String = VIEW & "IdentAreaSpecific"
        Public Const VIEW_OPTION As String = VIEW & "Option"
    End Module
End Namespace
