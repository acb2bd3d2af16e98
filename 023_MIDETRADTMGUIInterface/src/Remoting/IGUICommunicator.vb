' Reports communication status to the GUI: connection state, whether communication is in progress,
' and a disturbed flag that SetDisturbed changes.
Option Strict On
Option Explicit On

Namespace Remoting
Public Interface IGUICommunicator

    ReadOnly Property IsFdtCommunication() As Boolean

    ReadOnly Property CommState() As ConnectionStates
    ReadOnly Property CommunicationInProgressState() As CommunicationInProgressStates
    ReadOnly Property Disturbed() As Boolean
    Sub SetDisturbed(ByVal abValue As Boolean)
End Interface
End Namespace
