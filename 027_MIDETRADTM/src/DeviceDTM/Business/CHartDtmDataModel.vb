Option Strict On
Option Explicit On

Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.Comm
Imports MIDETRA.DTM.FDT.Comm_HART
Imports MIDETRA.DTM.Model.CommunicationModel
Imports MIDETRA.DTM.Model.DataServer

Namespace DeviceDTM.Business

    ''' <summary>
    ''' The data model of a bus without process channels (HART, FF): parameters and commands; its
    ''' protocol factory names the bus.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CBusDtmDataModel
        Inherits CDtmDataModel

        Public Sub New(ByVal aRtContext As CRTContext, ByVal aProtocolFactory As CDtmProtocolFactory)
            MyBase.New(aRtContext, aProtocolFactory)
        End Sub

        Public Sub New(ByVal aDataModel As CDtmDataModel)
            MyBase.New(aDataModel)
        End Sub

    End Class

    ''' <summary>
    ''' The data model of a HART DTM: parameters and HART commands.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CHartDtmDataModel
        Inherits CBusDtmDataModel

        Public Sub New(ByVal aRtContext As CRTContext)
            MyBase.New(aRtContext, New CHartProtocolFactory())
        End Sub

    End Class

    ''' <summary>
    ''' The data model of a Foundation Fieldbus DTM: parameters only. No FF protocol is part of
    ''' the runtime, so it works offline.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CFFDtmDataModel
        Inherits CBusDtmDataModel

        Public Sub New(ByVal aRtContext As CRTContext)
            MyBase.New(aRtContext, New CBusProtocolFactory(CRTRegisterServices.RTCommProtocolId.Foundation))
        End Sub

    End Class

    ''' <summary>
    ''' The factory of a bus without process channels: its bus category, database creators and
    ''' data model; no protocol and no commands unless a derived factory creates them.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CBusProtocolFactory
        Inherits CDtmProtocolFactory

        Public Sub New(ByVal aProtocol As CRTRegisterServices.RTCommProtocolId)
            m_ActiveBusCategory = CRTRegisterServices.GetProtocolGuid(aProtocol)
        End Sub

        Public Overrides Function GetDatabaseCreators() As CTrovisModelBase.TCreators
            Return New CTrovisModelBase.TCreators(m_ActiveBusCategory, AddressOf CTrovisModelBase.Create, AddressOf CTrovisCommunicationModule.Create, Nothing, Nothing)
        End Function

        Public Overrides Function CreateDataModelObject(ByVal aRTContext As CRTContext) As CDtmDataModel
            If aRTContext.DataModel Is Nothing Then
                Return New CBusDtmDataModel(aRTContext, Me)
            End If
            Dim dataModel As New CBusDtmDataModel(CType(aRTContext.DataModel, CDtmDataModel))
            dataModel.ProtocolFactory = Me
            Return dataModel
        End Function

        Public Overrides Function CreateCommProtocolObject(ByVal aProtocolRevision As String) As CRTCommProtocol
            Return Nothing
        End Function

        Public Overrides Function CreateCommandObject(ByVal aCommand As CCommand, ByVal bDownload As Boolean, ByVal aRTContext As CRTContext, ByVal aSuspendedCommandList As CCommandList) As CDtmCommand
            Throw New NotSupportedException("No protocol on the bus")
        End Function

    End Class

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CHartProtocolFactory
        Inherits CBusProtocolFactory

        Public Sub New()
            MyBase.New(CRTRegisterServices.RTCommProtocolId.Hart)
        End Sub

        Public Overrides Function CreateCommProtocolObject(ByVal aProtocolRevision As String) As CRTCommProtocol
            Return New CCommHartProtocol()
        End Function

        Public Overrides Function CreateCommandObject(ByVal aCommand As CCommand, ByVal bDownload As Boolean, ByVal aRTContext As CRTContext, ByVal aSuspendedCommandList As CCommandList) As CDtmCommand
            Return New CHartDtmCommand(aCommand, bDownload, aRTContext, aSuspendedCommandList)
        End Function

    End Class

    ''' <summary>
    ''' A HART command: its address is the command number. A read sends no data; a write sends
    ''' the values. A response code other than 0 fails the command.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CHartDtmCommand
        Inherits CDtmCommand

        Public Sub New(ByVal aCommand As CCommand, ByVal bDownload As Boolean, ByVal aRTContext As CRTContext, ByVal aSuspendedCommandList As CCommandList)
            MyBase.New(aCommand, bDownload, aRTContext, aSuspendedCommandList)
        End Sub

        Public Overrides Function CreateRequest(ByVal aProtocol As CRTCommProtocol) As CRTCommPacket
            Dim packet As CCommHartPacket = CType(aProtocol.CreatePacket(), CCommHartPacket)
            packet.SchemaCommType = RTCommSchemaType.RTComm_Transaction
            packet.CommandNumber = Byte.Parse(Command.Address)
            packet.CommData = New CRTByteStream With {.Bytes = If(IsDownload, BuildData(), New Byte() {})}
            Return packet
        End Function

        Public Overrides Function ProcessResponse(ByVal aResponse As CRTCommPacket) As Boolean
            If CType(aResponse, CCommHartPacket).ResponseCode <> 0 Then Return False
            Return MyBase.ProcessResponse(aResponse)
        End Function

    End Class

End Namespace
