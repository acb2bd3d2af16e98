Option Strict On
Option Explicit On

Imports MIDETRA.DTM.Remoting

Namespace Remoting

    ''' <summary>
    ''' Maps navigation nodes that arrive through remoting stubs to their source.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CRemoteNavigationNode

        Public Shared Function GetProxyInterface(ByVal aInterface As GUI.Interface.Remoting.IGUINavigationNode) As GUI.Interface.Remoting.IGUINavigationNode
            Return CType(CRemoteObject.GetSourceInterface(aInterface, GetType(GUI.Interface.Remoting.IGUINavigationNode)), GUI.Interface.Remoting.IGUINavigationNode)
        End Function

    End Class

End Namespace
