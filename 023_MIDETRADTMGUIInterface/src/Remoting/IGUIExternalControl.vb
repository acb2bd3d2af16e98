Option Strict On
Option Explicit On

Namespace Remoting
''' <summary>
''' A control that a parameter or a navigation node opens instead of the property browser.
''' </summary>
Public Interface IGUIExternalControl
End Interface
End Namespace
