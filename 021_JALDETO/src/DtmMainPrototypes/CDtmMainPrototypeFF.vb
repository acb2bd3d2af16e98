' Defines the Foundation fieldbus variant of the DTM main object. Both constructors pass their
' arguments unchanged to the base class. The shared COM hooks register the type under the
' Foundation protocol id, or remove it. CreateDataModel supplies a CFFDtmDataModel built on the
' given runtime context as the device-specific logic.
Imports System.Runtime.InteropServices
Imports MIDETRA.DTM.Global
Imports MIDETRA.DTM.FDT.Runtime

Namespace DtmMainPrototypes
Public Class CDtmMainPrototypeFF
    Inherits CDtmMainPrototype


    Public Sub New(ByVal a_InstallationPath As String)
        MyBase.New(a_InstallationPath)
    End Sub

    Public Sub New(ByVal a_InstallationPath As String, ByVal a_ExpiryDate As Date)
        MyBase.New(a_InstallationPath, a_ExpiryDate)
    End Sub

    ''' <summary>
    ''' COM registration calls the method marked with this attribute. Shadows hides the base class's
    ''' shared method of the same name, so the Foundation protocol id is used for this type.
    ''' </summary>
    <ComRegisterFunction()> _
    Public Shared Shadows Sub RegisterFunction(ByVal t As System.Type)
        CRTRegisterServices.Register(t, CRTRegisterServices.RTCommProtocolId.Foundation)
    End Sub

    <ComUnregisterFunction()> _
    Public Shared Shadows Sub UnregisterFunction(ByVal t As System.Type)
        CRTRegisterServices.Unregister(t)
    End Sub

    Protected Overrides Function CreateDataModel(ByVal aRtContext As MIDETRA.DTM.FDT.Runtime.CRTContext) As MIDETRA.DTM.DeviceDTM.Business.CDtmDataModel
        Tracer.EnterMethod(System.Reflection.MethodBase.GetCurrentMethod(), Nothing)
        Try
            'Instantiate the specific DTM logic
            Return New MIDETRA.DTM.DeviceDTM.Business.CFFDtmDataModel(aRtContext)
        Catch ex As Exception
            ' If construction throws, the exception is only traced and the function ends by
            ' returning Nothing.
            RTContext.Tracer.ReportException(ex)
        Finally
            RTContext.Tracer.LeaveMethod(Nothing)
        End Try
    End Function
End Class
End Namespace
