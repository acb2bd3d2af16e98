Option Strict On
Option Explicit On

Imports MIDETRA.DTM.Remoting

Namespace Model.PrivateFunctions

    ''' <summary>
    ''' The dependencies of a private function's control on the data of the DTM.
    ''' </summary>
    Public Interface IFunctionDepend
    End Interface

    ''' <summary>
    ''' The external control of a parameter or navigation node, as a private function gives it.
    ''' </summary>
    Public Interface IDtmExternalControl
        Inherits GUI.Interface.Remoting.IGUIExternalControl
        ReadOnly Property FunctionDepend() As IFunctionDepend
    End Interface

End Namespace

Namespace Model.PrivateFunctions.Remoting.Business

    ''' <summary>
    ''' Remoting stub for IFunctionDepend.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CRemoteFunctionDepend
        Inherits CRemoteStub
        Implements IFunctionDepend

        Private m_FunctionDepend As IFunctionDepend

        Public Sub New(ByVal aFunctionDepend As IFunctionDepend)
            m_FunctionDepend = aFunctionDepend
        End Sub

        Public Overrides ReadOnly Property DispatchInterface() As Object
            Get
                Return m_FunctionDepend
            End Get
        End Property

    End Class

End Namespace
