' Stand-in for the HART communication channel that an FDT frame hands to a DTM (a HART modem's
' communication DTM, not rebuilt): it reads the FDT HART requests, runs them on the device and
' answers through the DTM's IFdtCommunicationEvents, after the request has returned.
Imports System.Threading
Imports System.Xml
Imports Jigfdt.Fdt100

Public Class CHartChannel
    Implements IFdtCommunication

    Private Const COMMUNICATION_REFERENCE As String = "HART1"
    Private Const FDT_HEAD As String = "<FDT xmlns:fdt=""x-schema:FDTDataTypesSchema.xml"" xmlns:hart=""x-schema:FDTHARTCommunicationSchema.xml"">"

    Private m_Device As CHartDevice
    Private m_Callback As IFdtCommunicationEvents

    Public Sub New(ByVal aDevice As CHartDevice)
        m_Device = aDevice
    End Sub

    Public ReadOnly Property Device() As CHartDevice
        Get
            Return m_Device
        End Get
    End Property

    Private Shared Function ReadRequest(ByVal aFrame As String) As XmlElement
        Dim doc As New XmlDocument()
        doc.LoadXml(aFrame)
        Return CType(doc.DocumentElement.FirstChild, XmlElement)
    End Function

    Private Shared Sub Answer(ByVal aResponse As Action)
        ThreadPool.QueueUserWorkItem(Sub(state As Object) aResponse())
    End Sub

    ''' <summary>
    ''' protocolId is ignored and every connection gets the same communicationReference;
    ''' shortAddress is the only value read from the request.
    ''' </summary>
    Public Function ConnectRequest(ByVal callback As IFdtCommunicationEvents, ByVal invokeId As String, ByVal protocolId As String, ByVal fieldbusFrame As String) As Boolean Implements IFdtCommunication.ConnectRequest
        m_Callback = callback
        Dim shortAddress As String = ReadRequest(fieldbusFrame).GetAttribute("shortAddress")
        Answer(Sub() callback.OnConnectResponse(invokeId, FDT_HEAD & "<hart:ConnectResponse communicationReference=""" & COMMUNICATION_REFERENCE & """ shortAddress=""" & shortAddress & """/></FDT>"))
        Return True
    End Function

    ''' <summary>
    ''' fieldbusFrame is not read, so the disconnect is answered whatever reference it names.
    ''' </summary>
    Public Function DisconnectRequest(ByVal invokeId As String, ByVal fieldbusFrame As String) As Boolean Implements IFdtCommunication.DisconnectRequest
        Dim callback As IFdtCommunicationEvents = m_Callback
        Answer(Sub() callback.OnDisconnectResponse(invokeId, FDT_HEAD & "<hart:DisconnectResponse communicationReference=""" & COMMUNICATION_REFERENCE & """/></FDT>"))
        Return True
    End Function

    Public Function TransactionRequest(ByVal invokeId As String, ByVal fieldbusFrame As String) As Boolean Implements IFdtCommunication.TransactionRequest
        Dim request As XmlElement = ReadRequest(fieldbusFrame)
        Dim command As Integer = Integer.Parse(request.GetAttribute("commandNumber"))
        Dim data As XmlElement = CType(request.FirstChild, XmlElement)
        Dim response As Byte() = Nothing
        ' The request's communicationReference is not checked; only commandNumber and the data's
        ' byteArray are read.
        Dim responseCode As Byte = m_Device.Transaction(command, CHartDevice.HexToBytes(If(data Is Nothing, "", data.GetAttribute("byteArray"))), response)
        Dim callback As IFdtCommunicationEvents = m_Callback
        Answer(Sub() callback.OnTransactionResponse(invokeId, FDT_HEAD & "<hart:TransactionResponse communicationReference=""" & COMMUNICATION_REFERENCE & """ commandNumber=""" & command & _
                                                    """ responseCode=""" & responseCode & """ deviceStatus=""" & m_Device.Status & """><fdt:CommunicationData byteArray=""" & BitConverter.ToString(response).Replace("-", "") & """/></hart:TransactionResponse></FDT>"))
        Return True
    End Function

    Public Sub Abort(ByVal communicationReference As String) Implements IFdtCommunication.Abort
        Dim callback As IFdtCommunicationEvents = m_Callback
        If callback Is Nothing Then Return
        Answer(Sub() callback.OnAbort(communicationReference))
    End Sub

End Class
