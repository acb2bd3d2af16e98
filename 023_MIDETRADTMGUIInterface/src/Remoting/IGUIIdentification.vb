' Settable identification header: three label and text line pairs, with device and company images
' given both as file paths and as URL paths.
Option Strict On
Option Explicit On

Namespace Remoting
Public Interface IGUIIdentification
    Property Line1Label() As String
    Property Line1Text() As String
    Property Line2Label() As String
    Property Line2Text() As String
    Property Line3Label() As String
    Property Line3Text() As String

    Property DeviceImagePath() As String
    Property CompanyImagePath() As String

    Property DeviceImageUrlPath() As String
    Property CompanyImageUrlPath() As String
End Interface
End Namespace
