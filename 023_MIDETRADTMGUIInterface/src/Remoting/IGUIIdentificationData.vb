' Read-only counterpart of IGUIIdentification that holds the three line texts and the image paths
' and URLs, without the line labels.
Option Strict On
Option Explicit On 

Namespace Remoting
Public Interface IGUIIdentificationData
    ReadOnly Property Line1Text() As String
    ReadOnly Property Line2Text() As String
    ReadOnly Property Line3Text() As String

    ReadOnly Property DeviceImagePath() As String
    ReadOnly Property CompanyImagePath() As String

    ReadOnly Property DeviceImageUrlPath() As String
    ReadOnly Property CompanyImageUrlPath() As String
End Interface
End Namespace
