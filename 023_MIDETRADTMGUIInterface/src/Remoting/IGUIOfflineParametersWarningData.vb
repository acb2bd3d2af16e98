' Supplies texts, an image path and state for the offline-parameters warning area. Connection
' state, offline data state, a dismissed flag and a communication flag are settable. Visibility,
' loading from the device, closing and language updates go through methods.
Option Strict On
Option Explicit On

Namespace Remoting
Public Interface IGUIOfflineParametersWarningData
    Function GetApplicationPath() As String

    ReadOnly Property ParametersNotReadMessageLabel() As String
    ReadOnly Property ReadParametersLinkText() As String
    ReadOnly Property CloseButtonImagePath() As String
    ReadOnly Property CloseButtonText() As String
    ReadOnly Property ShowOfflineParametersWarningArea() As Boolean
    Property CurrentConnectionState() As ConnectionStates
    Property IsAreaDismissed() As Boolean
    Property CurrentDataState() As OfflineDataStates
    Property IsCommunicationSet() As Boolean
    ReadOnly Property IsOnline() As Boolean

    Function GetVisibility() As Boolean

    '''' <summary>
    '''' Modifizierte Parameter vom Gerät in die Appl lesen 
    '''' </summary>
    Sub LoadAllFromDevice()

    Sub OnCloseWarningArea()

    Sub UpdateLanguage()

End Interface
End Namespace
