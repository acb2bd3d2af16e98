Option Strict On
Option Explicit On

Imports Microsoft.Win32

''' <summary>
''' COM registration of DTM classes: marks the class as FDT DTM and names the protocol it
''' supports, under HKCR\CLSID\{class id}\Implemented Categories.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTRegisterServices

    ''' <summary>
    ''' The fieldbus protocols of the DTMs.
    ''' </summary>
    Public Enum RTCommProtocolId
        Hart
        Profibus
        Foundation
        ' The names that the DTMs' registration uses.
        KCommProHart = Hart
        COP_HART = Hart
    End Enum

    Public Const DTM_CATEGORY As String = "{036D1490-387B-11D4-86E1-00E0987270B9}"

    ''' <summary>
    ''' The FDT protocol id (GUID) of a protocol.
    ''' </summary>
    Public Shared Function GetProtocolGuid(ByVal aProtocol As RTCommProtocolId) As String
        Select Case aProtocol
            Case RTCommProtocolId.Hart
                Return "036D1498-387B-11D4-86E1-00E0987270B9"
            Case RTCommProtocolId.Profibus
                Return "036D1499-387B-11D4-86E1-00E0987270B9"
            Case Else
                Return "036D149A-387B-11D4-86E1-00E0987270B9"
        End Select
    End Function

    Private Shared Function CategoriesKey(ByVal aType As Type) As String
        Return "CLSID\{" & aType.GUID.ToString().ToUpperInvariant() & "}\Implemented Categories"
    End Function

    Public Shared Sub Register(ByVal aType As Type, ByVal aProtocol As RTCommProtocolId)
        Using key As RegistryKey = Registry.ClassesRoot.CreateSubKey(CategoriesKey(aType))
            key.CreateSubKey(DTM_CATEGORY).Close()
            key.CreateSubKey("{" & GetProtocolGuid(aProtocol) & "}").Close()
        End Using
    End Sub

    Public Shared Sub Unregister(ByVal aType As Type)
        Registry.ClassesRoot.DeleteSubKeyTree(CategoriesKey(aType), False)
    End Sub

End Class
