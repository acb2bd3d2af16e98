Option Strict On
Option Explicit On

Namespace Remoting

    ''' <summary>
    ''' An entry of a stub's creator table: the interface and the function that wraps it in a
    ''' stub of its own.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class TItem

        Public Delegate Function DCreator(ByVal astrArgs As String()) As CRemoteStub

        Public InterfaceType As Type
        Public Creator As DCreator

        Public Sub New(ByVal aInterfaceType As Type, ByVal aCreator As DCreator)
            InterfaceType = aInterfaceType
            Creator = aCreator
        End Sub

    End Class

    ''' <summary>
    ''' A stub that forwards an interface across application domains to the object that
    ''' handles it (DispatchInterface). Interfaces that the forwarded members hand out are
    ''' wrapped in stubs of their own through the creator table.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public MustInherit Class CRemoteStub
        Inherits MarshalByRefObject

        Public MustOverride ReadOnly Property DispatchInterface() As Object

        Protected Overridable ReadOnly Property CreatorTable() As TItem()
            Get
                Return New TItem() {}
            End Get
        End Property

        ''' <summary>
        ''' Returns a new stub for the interface aInterfaceType, or Nothing when the creator table
        ''' has no entry for it.
        ''' </summary>
        Public Function CreateInterface(ByVal aInterfaceType As Type, ByVal astrArgs As String()) As CRemoteStub
            For Each entry As TItem In CreatorTable
                If entry.InterfaceType Is aInterfaceType Then
                    Return entry.Creator(astrArgs)
                End If
            Next
            Return Nothing
        End Function

        Public Overrides Function InitializeLifetimeService() As Object
            Return Nothing
        End Function

    End Class

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CRemoteObject

        ''' <summary>
        ''' Returns the object behind a stub when it implements aInterfaceType (the source of the
        ''' interface), else aObject itself.
        ''' </summary>
        Public Shared Function GetSourceInterface(ByVal aObject As Object, ByVal aInterfaceType As Type) As Object
            Dim stub As CRemoteStub = TryCast(aObject, CRemoteStub)
            While stub IsNot Nothing AndAlso aInterfaceType.IsInstanceOfType(stub.DispatchInterface)
                aObject = stub.DispatchInterface
                stub = TryCast(aObject, CRemoteStub)
            End While
            Return aObject
        End Function

    End Class

End Namespace
