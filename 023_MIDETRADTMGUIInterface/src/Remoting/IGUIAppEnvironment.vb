' Gives GUI code access to its host: message boxes, error logging, application, user and app-data
' paths, configuration lookup with a caller-supplied default, and labelling flags.
Option Strict On
Option Explicit On

Imports System.Windows.Forms

Namespace Remoting
Public Interface IGUIAppEnvironment
    ''' <summary>
    ''' Every argument after the text is optional. With none given, the dialog shows an OK button
    ''' and an exclamation icon, with the first button as default.
    ''' </summary>
    Function DisplayMessage(ByVal aMsgText As String, Optional ByVal aTitle As String = Nothing, Optional ByVal aButtons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal aIcon As MessageBoxIcon = MessageBoxIcon.Exclamation, Optional ByVal aDefButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1, Optional ByVal aHelpFile As String = Nothing, Optional ByVal aHelpContext As String = Nothing) As System.Windows.Forms.DialogResult
    Sub LogErrorMessage(ByVal aMsgText As String)

    ReadOnly Property ApplicationPath() As String
    ReadOnly Property UserDataPath() As String
    ReadOnly Property AppDataPath() As String

    Function GetConfigValue(ByVal aKey As String, ByVal aDefaultValue As Object) As Object

    ReadOnly Property PrivateDialogEnabled() As Boolean

    ReadOnly Property AppropriateGuiLabel() As String
End Interface
End Namespace
