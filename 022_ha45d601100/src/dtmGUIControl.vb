' Defines two COM-visible classes for a HART device type manager. The GUI control registers and
' unregisters itself with the runtime registration service when COM registration runs it. The main
' class derives from a HART prototype and passes its own assembly's folder to the base
' constructor. It also overrides the about dialog to show the assembly version.
Imports DtmMainLib
Imports DtmMainLib.GUI
Imports MIDETRA.DTM.FDT
Imports System.IO
Imports System.Reflection
''' <summary>
''' The COM identifiers here must match the constants below; changing them breaks existing
''' registrations.
''' </summary>
<ComClass(CDtmGUIControl.ClassId, CDtmGUIControl.InterfaceId, CDtmGUIControl.EventsId)> _
<System.Runtime.InteropServices.ComVisible(True)> _
<System.Runtime.InteropServices.ProgId("ha45d601_1_00.CDtmGUIControl")> _
Public Class CDtmGUIControl

    Public Const ClassId As String = "D87F9E35-1839-42f8-A75A-A2AC48054608"
    Public Const InterfaceId As String = "18804F9D-E0AB-4fb9-A1E9-5281F291EC2E"
    Public Const EventsId As String = "019E8B96-6DE4-4dda-92DE-E3754EB12FC4"
    Public Const ProgIdId As String = "ha45d601_1_00.CDtmGUIControl"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    Public ReadOnly Property AssemblyName() As String
        Get
            ' Returns the full display name, including version, culture and public key token.
            Return Assembly.GetExecutingAssembly().ToString
        End Get
    End Property
    ''' <summary>
    ''' COM registration calls this with the class type and ties it to the HART protocol identifier.
    ''' </summary>
    <System.Runtime.InteropServices.ComRegisterFunction()> _
    Public Overloads Shared Sub RegisterFunction(ByVal t As Type)
        Runtime.CRTRegisterServices.Register(t, Runtime.CRTRegisterServices.RTCommProtocolId.KCommProHart)
    End Sub
    <System.Runtime.InteropServices.ComUnregisterFunction()> _
    Public Overloads Shared Sub UnregisterFunction(ByVal t As Type)
        Runtime.CRTRegisterServices.Unregister(t)
    End Sub
End Class
<System.Runtime.InteropServices.ComVisible(True)> _
<Microsoft.VisualBasic.ComClass("D9B78C99-CFD8-42b6-839C-731707E539F2", "84CD2A48-A57E-45b4-8D24-C6303E4DA6BB", "434374B6-9865-4620-B5CB-4736077D26BE")> _
<System.Runtime.InteropServices.ProgId("ha45d601_1_00.CDtmMain")> _
Public Class CDtmMain
    Inherits JALDETO.DtmMainPrototypes.CDtmMainPrototypeHART

    Public Const ClassId As String = "D9B78C99-CFD8-42b6-839C-731707E539F2"
    Public Const InterfaceId As String = "84CD2A48-A57E-45b4-8D24-C6303E4DA6BB"
    Public Const EventsId As String = "434374B6-9865-4620-B5CB-4736077D26BE"
    Public Const ProgIdId As String = "ha45d601_1_00.CDtmMain"
    
    Public Sub New()
        ' This is a Shared helper because instance members can't be used in the MyBase.New
        ' argument.
        MyBase.New(GetInstallationPath())
    End Sub
    Private Shared Function GetInstallationPath() As String
        Dim localPath As Uri = New Uri(System.Reflection.MethodBase.GetCurrentMethod.DeclaringType.Assembly.CodeBase)
        Return Path.GetDirectoryName(localPath.LocalPath)
    End Function

    Public Overrides Sub AboutDialog()
        Dim info As String = "MIDETRA DTM Version: "

        ' Without a runtime context, the box shows only the label.
        If Not Me.RTContext Is Nothing Then
            Dim version As Version = Reflection.Assembly.GetAssembly(Me.GetType).GetName().Version

            If Not version Is Nothing Then
                info &= String.Format("{0}.{1}.{2}.{3}", version.Major, version.Minor, version.Build, version.Revision)
            Else
                info &= "not yet accessible"
            End If
        End If

        MessageBox.Show(info, "About MIDETRA DTM")
    End Sub

End Class
