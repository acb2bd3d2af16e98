Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.Global.Tracing

''' <summary>
''' The DTM object of a device: the FDT interface of the runtime bound to the device's data
''' model. A concrete DTM derives from it and creates its data model (CreateDataModel).
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CDeviceDtm
    Inherits CRTDtmInterface

    ''' <summary>
    ''' Raised for every DTM event, so that the DTM's user interface follows the Gui* events.
    ''' </summary>
    Public Event DtmEventRaised(ByVal aEvent As RTDtmEventType, ByVal aEventParameter As Object)

    ''' <summary>
    ''' Binds the context to this DTM, reads the settings of the installation folder and traces
    ''' the system information (gathered only when tracing is on). The derived DTM creates the
    ''' data model (Create).
    ''' </summary>
    Public Sub New(ByVal aContext As CDtmContext, ByVal aInstallationPath As String)
        MyBase.New(aContext)
        aContext.DtmInterface = Me
        aContext.Initialize(aInstallationPath)
        If Tracer.TraceService IsNot Nothing AndAlso Tracer.TraceService.Enabled Then
            Tracer.ReportMessage(New SystemInformationSummary(Me.GetType().Assembly).Retrieve(), ITracer.RTSeverity.Information, True)
        End If
    End Sub

    ''' <summary>
    ''' Creates the data model of the device (CreateDataModel); a derived DTM calls it once its
    ''' own constructor has set what its data model needs.
    ''' </summary>
    Protected Sub Create()
        RTContext.DataModel = CreateDataModel(RTContext)
    End Sub

    ''' <summary>
    ''' Creates the data model of the device; HART unless a derived DTM creates another.
    ''' </summary>
    Protected Overridable Function CreateDataModel(ByVal aRtContext As CRTContext) As CDtmDataModel
        Return New CHartDtmDataModel(aRtContext)
    End Function

    ''' <summary>
    ''' Creates the object through which the communication reaches the frame.
    ''' </summary>
    Protected Overridable Function CreateFdtCommunicationInterface(ByVal aRtContext As CRTContext) As CDtmFdtCommunicationInterface
        Return New CDtmFdtCommunicationInterface(aRtContext)
    End Function

    ''' <summary>
    ''' Shows the name and version of the DTM.
    ''' </summary>
    Public Overridable Sub AboutDialog()
        Dim name As Reflection.AssemblyName = Me.GetType().Assembly.GetName()
        MessageBox.Show(name.Name & " " & name.Version.ToString(), "About")
    End Sub

    ''' <summary>
    ''' The frame's communication is used through the DTM's communication interface.
    ''' </summary>
    Protected Overrides Function IDtm_SetCommunication(ByVal communication As Jigfdt.Fdt100.IFdtCommunication) As Boolean
        Dim commInterface As CDtmFdtCommunicationInterface = CreateFdtCommunicationInterface(RTContext)
        commInterface.FdtCommunication = communication
        Return MyBase.IDtm_SetCommunication(commInterface)
    End Function

    ''' <summary>
    ''' A change of the FDT state updates the locks of the bus configuration parameters, once the
    ''' data model has been built (from Running on).
    ''' </summary>
    Public Overrides Sub DtmEvent(ByVal aEvent As RTDtmEventType, Optional ByVal aEventParameter As Object = Nothing)
        MyBase.DtmEvent(aEvent, aEventParameter)
        If aEvent = RTDtmEventType.FdtStateChanged AndAlso FdtState >= RTDtmFdtState.dfsRunning Then
            CType(RTContext.DataModel, CDtmDataModel).UpdateCommuncicationParameterLocks()
        End If
        RaiseEvent DtmEventRaised(aEvent, aEventParameter)
    End Sub

End Class

''' <summary>
''' The DTM's side of the frame's communication: every request passes through here to the
''' frame's IFdtCommunication, so that a DTM can follow its traffic.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CDtmFdtCommunicationInterface
    Implements Jigfdt.Fdt100.IFdtCommunication

    Private m_RTContext As CRTContext
    Private m_FdtCommunication As Jigfdt.Fdt100.IFdtCommunication

    Public Sub New(ByVal aRTContext As CRTContext)
        m_RTContext = aRTContext
    End Sub

    Public ReadOnly Property Tracer() As CMethodTracer
        Get
            Return m_RTContext.Tracer
        End Get
    End Property

    ''' <summary>
    ''' The frame's communication.
    ''' </summary>
    Public Property FdtCommunication() As Jigfdt.Fdt100.IFdtCommunication
        Get
            Return m_FdtCommunication
        End Get
        Set(ByVal value As Jigfdt.Fdt100.IFdtCommunication)
            m_FdtCommunication = value
        End Set
    End Property

    Public Overridable Function ConnectRequest(ByVal callback As Jigfdt.Fdt100.IFdtCommunicationEvents, ByVal invokeId As String, ByVal protocolId As String, ByVal fieldbusFrame As String) As Boolean Implements Jigfdt.Fdt100.IFdtCommunication.ConnectRequest
        Tracer.ReportMessage(Reflection.MethodBase.GetCurrentMethod(), fieldbusFrame, "sends")
        Return m_FdtCommunication.ConnectRequest(callback, invokeId, protocolId, fieldbusFrame)
    End Function

    Public Overridable Function DisconnectRequest(ByVal invokeId As String, ByVal fieldbusFrame As String) As Boolean Implements Jigfdt.Fdt100.IFdtCommunication.DisconnectRequest
        Tracer.ReportMessage(Reflection.MethodBase.GetCurrentMethod(), fieldbusFrame, "sends")
        Return m_FdtCommunication.DisconnectRequest(invokeId, fieldbusFrame)
    End Function

    Public Overridable Function TransactionRequest(ByVal invokeId As String, ByVal fieldbusFrame As String) As Boolean Implements Jigfdt.Fdt100.IFdtCommunication.TransactionRequest
        Tracer.ReportMessage(Reflection.MethodBase.GetCurrentMethod(), fieldbusFrame, "sends")
        Return m_FdtCommunication.TransactionRequest(invokeId, fieldbusFrame)
    End Function

    Public Overridable Sub Abort(ByVal communicationReference As String) Implements Jigfdt.Fdt100.IFdtCommunication.Abort
        m_FdtCommunication.Abort(communicationReference)
    End Sub

End Class
