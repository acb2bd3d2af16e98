Option Strict On
Option Explicit On

Imports System.Data
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.Comm
Imports MIDETRA.DTM.Model.DataServer
Imports MIDETRA.DTM.Model.CommunicationModel

Namespace DeviceDTM.Business

    ''' <summary>
    ''' The data model of a device DTM. CreateDataModel reads the tables that the device type's
    ''' row of _VERSION (XMLData\DTMDataModel.xml) names: _PARAM (parameters), _MAIN (Type/Name
    ''' pairs of parameters with a fixed meaning), _COMM (device commands) and _CHANNEL (channel
    ''' database). Bus specific models derive from it.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CDtmDataModel
        Implements IRTDataModel, IRTOnlineParameters

        Private m_RTContext As CRTContext
        Private m_ProtocolFactory As CDtmProtocolFactory
        Private m_Servers As New Dictionary(Of String, CDtmServer)
        Private m_Channels As New CDtmChannels()
        Private m_MainTable As DataTable
        Private m_OnlineTransactionState As IRTOnlineParameters.RTOnlineTransactionState = IRTOnlineParameters.RTOnlineTransactionState.ooaNone
        Private m_strTransferInvokeId As String = ""

        Public Sub New(ByVal aRTContext As CRTContext, ByVal aProtocolFactory As CDtmProtocolFactory)
            m_RTContext = aRTContext
            m_ProtocolFactory = aProtocolFactory
        End Sub

        ''' <summary>
        ''' Takes over the context, servers and channels of another data model.
        ''' </summary>
        Public Sub New(ByVal aDataModel As CDtmDataModel)
            m_RTContext = aDataModel.m_RTContext
            m_ProtocolFactory = aDataModel.m_ProtocolFactory
            m_Servers = aDataModel.m_Servers
            m_Channels = aDataModel.m_Channels
            m_MainTable = aDataModel.m_MainTable
        End Sub

        Public ReadOnly Property RTContext() As CRTContext
            Get
                Return m_RTContext
            End Get
        End Property

        Public Property ProtocolFactory() As CDtmProtocolFactory
            Get
                Return m_ProtocolFactory
            End Get
            Set(ByVal value As CDtmProtocolFactory)
                m_ProtocolFactory = value
            End Set
        End Property

        Public ReadOnly Property Channels() As CDtmChannels
            Get
                Return m_Channels
            End Get
        End Property

        ''' <summary>
        ''' The data server with the id, or Nothing.
        ''' </summary>
        Public Function GetDataServer(ByVal aServerId As String) As CDtmServer
            Dim server As CDtmServer = Nothing
            m_Servers.TryGetValue(aServerId, server)
            Return server
        End Function

        ''' <summary>
        ''' The name of the parameter with a fixed meaning: the Name of the _MAIN row whose Type is
        ''' the key without its "e" ("BMCP" for eBMCP), "&amp;" removed; "" when there is none.
        ''' </summary>
        Public Function DeviceDataKeyToParamName(ByVal aKey As IRTDataModel.RTDeviceDataKey) As String
            If m_MainTable Is Nothing Then Return ""
            For Each row As DataRow In m_MainTable.Rows
                If CTrovisModelBase.GetItem(row, "Type") = aKey.ToString().Substring(1) Then
                    Return CTrovisModelBase.GetItem(row, "Name").Replace("&", "")
                End If
            Next
            Return ""
        End Function

        Private ReadOnly Property MainServer() As CTransServer
            Get
                Return CType(GetDataServer(CProcessTransServer.MainServerId), CTransServer)
            End Get
        End Property

#Region "IRTDataModel"

        Public Sub CreateDataModel(ByVal aDtmInit As CRTDtmInit) Implements IRTDataModel.CreateDataModel
            Dim versionRow As DataRow = m_RTContext.DtmInformation.GetVersionRow(aDtmInit)
            Dim tables As DataSet = m_RTContext.DtmInformation.DataSet
            Dim server As New CTransServer(CProcessTransServer.MainServerId)
            For Each row As DataRow In tables.Tables(CTrovisModelBase.GetItem(versionRow, "_PARAM")).Rows
                server.AddParameter(New CDtmParameter(Me, CTrovisModelBase.GetItem(row, "ID"), CTrovisModelBase.GetItem(row, "Label"), CTrovisModelBase.GetItem(row, "Type"), _
                                                      CTrovisModelBase.GetItem(row, "Unit"), CTrovisModelBase.GetItem(row, "Default"), CTrovisModelBase.GetItem(row, "Values")) With {.Edit = CTrovisModelBase.GetItem(row, "Edit")})
            Next
            m_MainTable = tables.Tables(CTrovisModelBase.GetItem(versionRow, "_MAIN"))
            Dim creators As CTrovisModelBase.TCreators = m_ProtocolFactory.GetDatabaseCreators()
            Dim commTable As DataTable = tables.Tables(CTrovisModelBase.GetItem(versionRow, "_COMM"))
            If commTable IsNot Nothing Then
                server.CommunicationModule = CType(creators.ModuleCreator(creators.DatabaseCreator(commTable)), CTrovisCommunicationModule)
            End If
            Dim channelTable As DataTable = tables.Tables(CTrovisModelBase.GetItem(versionRow, "_CHANNEL"))
            If channelTable IsNot Nothing AndAlso creators.ChannelDatabaseCreator IsNot Nothing Then
                server.ChannelModule = creators.ChannelModuleCreator(creators.ChannelDatabaseCreator(channelTable))
            End If
            m_Servers.Clear()
            m_Servers.Add(server.ID, server)
            m_Channels.Clear()
            CreateChannels()
        End Sub

        ''' <summary>
        ''' Sets every parameter to its default.
        ''' </summary>
        Public Overridable Sub InitNew(ByVal aDtmInit As CRTDtmInit) Implements IRTDataModel.InitNew
            For Each parameter As CDtmParameter In MainServer.Parameters
                Dim defaultValue As Object = parameter.ParseValue(parameter.DefaultValue)
                parameter.Value = If(defaultValue, parameter.DefaultValue)
                parameter.ResetModified()
            Next
        End Sub

        ''' <summary>
        ''' Reads the values ("P.name") and the channel assignments ("C.channel").
        ''' </summary>
        Public Overridable Sub ReadFromPropBag(ByVal aPropBag As CRTPropertyBag) Implements IRTPersist.ReadFromPropBag
            For Each parameter As CDtmParameter In MainServer.Parameters
                Dim text As String = aPropBag.Read("P." & parameter.Name, Nothing)
                If text IsNot Nothing Then
                    Dim value As Object = parameter.ParseValue(text)
                    If value IsNot Nothing Then parameter.Value = value
                End If
                parameter.ResetModified()
            Next
            For Each channel As CDtmChannel In m_Channels.Values
                channel.ChannelElement.ProtectedByChannelAssignment = aPropBag.Read("C." & channel.ChannelId, "0") = "1"
            Next
        End Sub

        Public Overridable Sub WriteToPropBag(ByVal aPropBag As CRTPropertyBag) Implements IRTPersist.WriteToPropBag
            For Each parameter As CDtmParameter In MainServer.Parameters
                aPropBag.Write("P." & parameter.Name, parameter.ValueText)
            Next
            For Each channel As CDtmChannel In m_Channels.Values
                aPropBag.Write("C." & channel.ChannelId, If(channel.ChannelElement.ProtectedByChannelAssignment, "1", "0"))
            Next
        End Sub

        Public Function GetChannelList() As IRTChannelList Implements IRTDataModel.GetChannelList
            Return m_Channels
        End Function

        ''' <summary>
        ''' The parameters named aPath or below it ("aPath.xxx"); all for "".
        ''' </summary>
        Public Function GetParameterList(Optional ByVal aPath As String = "", Optional ByVal aFunctionCall As CRTFunctionCall = Nothing) As IRTParameterList Implements IRTDataModel.GetParameterList
            Dim list As New CDtmParameterList()
            For Each parameter As CDtmParameter In MainServer.Parameters
                If aPath = "" OrElse parameter.Name = aPath OrElse parameter.Name.StartsWith(aPath & ".") Then list.Add(parameter)
            Next
            Return list
        End Function

        ''' <summary>
        ''' The parameter frame (BMCP) goes through UpdateBMCPFromFrame, every other parameter
        ''' through ValueFromString.
        ''' </summary>
        Public Function SetParameterValue(ByVal aParameter As IRTParameter, ByVal aValue As String) As Boolean Implements IRTDataModel.SetParameterValue
            If aParameter.Name = DeviceDataKeyToParamName(IRTDataModel.RTDeviceDataKey.eBMCP) Then
                Return UpdateBMCPFromFrame(aParameter, aValue)
            End If
            Return CType(aParameter, CDtmParameter).ValueFromString(aValue)
        End Function

        Public Function CreateCommProtocol() As CRTCommProtocol Implements IRTDataModel.CreateCommProtocol
            Return m_ProtocolFactory.CreateCommProtocolObject("")
        End Function

        ''' <summary>
        ''' Runs the read (or write) commands that carry any of the named parameters.
        ''' </summary>
        Public Function TransferParameters(ByVal aInvokeId As String, ByVal aNames As IList(Of String), ByVal abDownload As Boolean, ByVal aDone As CRTCommunicator.DTransactionsDone) As Boolean Implements IRTDataModel.TransferParameters
            Return Transfer(aInvokeId, aNames, abDownload, Nothing, aDone)
        End Function

        Public Function ReadDeviceValues(ByVal aInvokeId As String, ByVal aValues As IDictionary(Of String, Object), ByVal aDone As CRTCommunicator.DTransactionsDone) As Boolean Implements IRTDataModel.ReadDeviceValues
            Return Transfer(aInvokeId, (From parameter As CDtmParameter In MainServer.Parameters Select parameter.Name).ToList(), False, aValues, aDone)
        End Function

        ''' <summary>
        ''' A read puts the device's values into aValues when it is given, else into the parameters.
        ''' </summary>
        Private Function Transfer(ByVal aInvokeId As String, ByVal aNames As IList(Of String), ByVal abDownload As Boolean, ByVal aValues As IDictionary(Of String, Object), ByVal aDone As CRTCommunicator.DTransactionsDone) As Boolean
            If MainServer.CommunicationModule Is Nothing Then Return False
            Dim transactions As New List(Of IRTCommTransaction)
            For Each command As CCommand In MainServer.CommunicationModule.Commands
                If If(abDownload, command.IsWrite, command.IsRead) AndAlso command.Items.Exists(Function(i As CCommandItem) aNames.Contains(i.ParameterName)) Then
                    Dim transaction As CDtmCommand = m_ProtocolFactory.CreateCommandObject(command, abDownload, m_RTContext, Nothing)
                    transaction.DeviceValues = aValues
                    transactions.Add(transaction)
                End If
            Next
            If transactions.Count = 0 Then Return False
            Return m_RTContext.Communicator.ExecuteTransactions(aInvokeId, transactions, aDone)
        End Function

        ''' <summary>
        ''' A download leaves out the parameters of the commands that run a device function.
        ''' </summary>
        Public Function TriggerUpDownload(ByVal aInvokeId As String, ByVal aPath As String, ByVal abDownload As Boolean) As Boolean Implements IRTDataModel.TriggerUpDownload
            If m_OnlineTransactionState <> IRTOnlineParameters.RTOnlineTransactionState.ooaNone Then Return False
            Dim names As New List(Of String)
            Dim parameters As IRTParameterList = GetParameterList(aPath)
            For i As Integer = 0 To parameters.Count - 1
                If Not (abDownload AndAlso IsFunctionOnly(parameters.Item(i).Name)) Then names.Add(parameters.Item(i).Name)
            Next
            m_OnlineTransactionState = If(abDownload, IRTOnlineParameters.RTOnlineTransactionState.ooaDownload, IRTOnlineParameters.RTOnlineTransactionState.ooaUpload)
            m_strTransferInvokeId = aInvokeId
            If Not TransferParameters(aInvokeId, names, abDownload, AddressOf UpDownloadDone) Then
                m_OnlineTransactionState = IRTOnlineParameters.RTOnlineTransactionState.ooaNone
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' True for a parameter of a command that runs a device function.
        ''' </summary>
        Private Function IsFunctionOnly(ByVal aName As String) As Boolean
            Return MainServer.CommunicationModule IsNot Nothing AndAlso MainServer.CommunicationModule.Commands.Exists(Function(c As CCommand) c.FunctionOnly AndAlso c.Contains(aName))
        End Function

        Private Sub UpDownloadDone(ByVal aInvokeId As String, ByVal abSuccess As Boolean)
            Dim bDownload As Boolean = (m_OnlineTransactionState = IRTOnlineParameters.RTOnlineTransactionState.ooaDownload)
            m_OnlineTransactionState = IRTOnlineParameters.RTOnlineTransactionState.ooaNone
            If abSuccess AndAlso bDownload Then
                For Each parameter As CDtmParameter In MainServer.Parameters
                    parameter.ResetModified()
                Next
            End If
            If bDownload Then
                m_RTContext.FDTContainer.OnDownloadFinished(aInvokeId, abSuccess)
                m_RTContext.DtmInterface.DtmEvent(CRTDtmInterface.RTDtmEventType.DownloadFinished, abSuccess)
            Else
                m_RTContext.FDTContainer.OnUploadFinished(aInvokeId, abSuccess)
                m_RTContext.DtmInterface.DtmEvent(CRTDtmInterface.RTDtmEventType.UploadFinished, abSuccess)
            End If
        End Sub

        ''' <summary>
        ''' Aborts the running up- or download with the invoke id.
        ''' </summary>
        Public Function CancelUpDownload(ByVal aInvokeId As String) As Boolean Implements IRTDataModel.CancelUpDownload
            If m_OnlineTransactionState = IRTOnlineParameters.RTOnlineTransactionState.ooaNone OrElse aInvokeId <> m_strTransferInvokeId Then Return False
            m_RTContext.Communicator.AbortCommunication()
            Return True
        End Function

        Public ReadOnly Property OnlineTransactionState() As IRTOnlineParameters.RTOnlineTransactionState Implements IRTOnlineParameters.OnlineTransactionState
            Get
                Return m_OnlineTransactionState
            End Get
        End Property

#End Region

        ''' <summary>
        ''' A parameter value has changed: the data set is modified.
        ''' </summary>
        Friend Sub OnParameterValueChanged(ByVal aParameter As CDtmParameter)
            m_RTContext.DtmDataState.DataModified(True)
        End Sub

#Region "Overridables of bus specific models"

        ''' <summary>
        ''' Creates the channels of the data model; a device without process channels has none.
        ''' </summary>
        Protected Overridable Sub CreateChannels()
        End Sub

        ''' <summary>
        ''' Builds the parameter frame (BMCP) from the module parameters.
        ''' </summary>
        Protected Overridable Sub UpdateBMCPFromParameters()
        End Sub

        ''' <summary>
        ''' Sets the module parameters from the parameter frame (BMCP).
        ''' </summary>
        Protected Overridable Sub UpdateParametersfromBMCP()
        End Sub

        ''' <summary>
        ''' Takes over a parameter frame that the frame application set.
        ''' </summary>
        Protected Overridable Function UpdateBMCPFromFrame(ByVal aRTBmcpPar As IRTParameter, ByVal aNewValue As String) As Boolean
            Return CType(aRTBmcpPar, CDtmParameter).ValueFromString(aNewValue)
        End Function

        ''' <summary>
        ''' Activates the channels of the configured modules.
        ''' </summary>
        Protected Overridable Sub ConfigureChannelsFromBMCP()
        End Sub

        ''' <summary>
        ''' True when a parameter of the bus configuration has changed.
        ''' </summary>
        Public Overridable Function IsCommunicationParameterModified() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Locks the parameters of the bus configuration where they may not change.
        ''' </summary>
        Public Overridable Sub UpdateCommuncicationParameterLocks()
        End Sub

        ''' <summary>
        ''' The configured modules of a modular device; deviceInformation is the device
        ''' description file (GSD) when the frame has one.
        ''' </summary>
        Public Overridable Function GetInternalChannelModules(Optional ByVal deviceInformation As String = "") As CRTModuleElement()
            Return New CRTModuleElement() {}
        End Function

#End Region

    End Class

    ''' <summary>
    ''' A list of parameters, looked up by name.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CDtmParameterList
        Inherits List(Of CDtmParameter)
        Implements IRTParameterList

        Public ReadOnly Property Count1() As Integer Implements IRTParameterList.Count
            Get
                Return Count
            End Get
        End Property

        Public ReadOnly Property Item1(ByVal aIndex As Integer) As IRTParameter Implements IRTParameterList.Item
            Get
                Return Item(aIndex)
            End Get
        End Property

        Public Function Lookup(ByVal aName As String) As IRTParameter Implements IRTParameterList.Lookup
            Return Find(Function(p As CDtmParameter) p.Name = aName)
        End Function

    End Class

    ''' <summary>
    ''' Creates the bus specific objects of a data model.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public MustInherit Class CDtmProtocolFactory

        Protected m_ActiveBusCategory As String = ""

        ''' <summary>
        ''' The GUID of the bus category that the factory serves.
        ''' </summary>
        Public Overridable Property ActiveBusCategory() As String
            Get
                Return m_ActiveBusCategory
            End Get
            Set(ByVal Value As String)
                m_ActiveBusCategory = Value
            End Set
        End Property

        Public MustOverride Function GetDatabaseCreators() As CTrovisModelBase.TCreators
        Public MustOverride Function CreateDataModelObject(ByVal aRTContext As CRTContext) As CDtmDataModel
        ''' <summary>
        ''' The protocol of the bus, or Nothing when the DTM cannot communicate on it.
        ''' </summary>
        Public MustOverride Function CreateCommProtocolObject(ByVal aProtocolRevision As String) As CRTCommProtocol
        Public MustOverride Function CreateCommandObject(ByVal aCommand As CCommand, ByVal bDownload As Boolean, ByVal aRTContext As CRTContext, ByVal aSuspendedCommandList As CCommandList) As CDtmCommand

    End Class

    ''' <summary>
    ''' A device command as a transaction of the communicator: the request carries the values of
    ''' the command's parameters (download), the response gives them (upload).
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public MustInherit Class CDtmCommand
        Implements IRTCommTransaction

        Private m_Command As CCommand
        Private m_bDownload As Boolean
        Private m_RTContext As CRTContext
        Private m_SuspendedCommandList As CCommandList

        ''' <summary>
        ''' Where a read puts the device's values (by parameter name) instead of into the
        ''' parameters; Nothing for an upload.
        ''' </summary>
        Public DeviceValues As IDictionary(Of String, Object)

        ''' <summary>
        ''' aSuspendedCommandList: commands that wait for this one, or Nothing.
        ''' </summary>
        Public Sub New(ByVal aCommand As CCommand, ByVal bDownload As Boolean, ByVal aRTContext As CRTContext, ByVal aSuspendedCommandList As CCommandList)
            m_Command = aCommand
            m_bDownload = bDownload
            m_RTContext = aRTContext
            m_SuspendedCommandList = aSuspendedCommandList
        End Sub

        Public ReadOnly Property Command() As CCommand
            Get
                Return m_Command
            End Get
        End Property

        Public ReadOnly Property IsDownload() As Boolean
            Get
                Return m_bDownload
            End Get
        End Property

        Public ReadOnly Property SuspendedCommandList() As CCommandList
            Get
                Return m_SuspendedCommandList
            End Get
        End Property

        Private ReadOnly Property DataModel() As CDtmDataModel
            Get
                Return CType(m_RTContext.DataModel, CDtmDataModel)
            End Get
        End Property

        Public MustOverride Function CreateRequest(ByVal aProtocol As CRTCommProtocol) As CRTCommPacket Implements IRTCommTransaction.CreateRequest

        ''' <summary>
        ''' An upload takes over the data of the response; a download only needs an answer.
        ''' </summary>
        Public Overridable Function ProcessResponse(ByVal aResponse As CRTCommPacket) As Boolean Implements IRTCommTransaction.ProcessResponse
            If m_bDownload Then Return True
            Return aResponse.CommData IsNot Nothing AndAlso TakeOverData(aResponse.CommData.Bytes)
        End Function

        ''' <summary>
        ''' The command's data from the current parameter values.
        ''' </summary>
        Protected Function BuildData() As Byte()
            Dim data As New List(Of Byte)
            Dim server As CDtmServer = DataModel.GetDataServer(CProcessTransServer.MainServerId)
            For Each item As CCommandItem In m_Command.Items
                data.AddRange(item.DataType.Encode(server.GetParameter(item.ParameterName).ValueText))
            Next
            Return data.ToArray()
        End Function

        ''' <summary>
        ''' Sets the parameters from the command's data; False when the data is too short. An item
        ''' without fixed size takes the rest of the data.
        ''' </summary>
        Protected Function TakeOverData(ByVal aData As Byte()) As Boolean
            Dim server As CDtmServer = DataModel.GetDataServer(CProcessTransServer.MainServerId)
            Dim offset As Integer = 0
            For Each item As CCommandItem In m_Command.Items
                Dim size As Integer = item.DataType.SizeOf
                If size < 0 Then size = aData.Length - offset
                If offset + size > aData.Length Then Return False
                Dim parameter As CDtmParameter = server.GetParameter(item.ParameterName)
                Dim value As Object = parameter.ParseValue(item.DataType.Decode(aData, offset, size))
                If value Is Nothing Then Return False
                If DeviceValues Is Nothing Then parameter.Value = value Else DeviceValues(item.ParameterName) = value
                offset += size
            Next
            Return True
        End Function

    End Class

End Namespace
