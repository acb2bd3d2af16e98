Option Strict On
Option Explicit On

Imports System.Xml
Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.Comm

Namespace FDT.Comm_HART

    ''' <summary>
    ''' A HART communication document: connect to the short address, and transactions of a
    ''' command number with data; the response carries the response code and device status.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CCommHartPacket
        Inherits CRTCommPacket

        ''' <summary>
        ''' Bound to the prefix "hart" in ReadXML, so that the response elements are selected as
        ''' hart:ConnectResponse and the like.
        ''' </summary>
        Public Const HART_NAMESPACE As String = "x-schema:FDTHARTCommunicationSchema.xml"

        ''' <summary>
        ''' ShortAddress and CommandNumber are written into every request. CommandNumber and
        ''' ResponseCode are set from a transaction response, which CHartDtmCommand checks for 0.
        ''' </summary>
        Public ShortAddress As Byte
        Public CommandNumber As Byte
        Public ResponseCode As Byte

        ''' <summary>
        ''' Resets the HART fields along with the base packet, so a reused packet does not carry the
        ''' previous command's number, code or status.
        ''' </summary>
        Public Overrides Sub Clear()
            MyBase.Clear()
            ShortAddress = 0
            CommandNumber = 0
            ResponseCode = 0
            DeviceStatus = 0
        End Sub

        ''' <summary>
        ''' Only connect, disconnect and transaction requests have a form, and any other schema type
        ''' throws. The same tag replacements then run for each of the three forms.
        ''' </summary>
        Public Overrides Function CreateXML(ByVal aRTContext As CRTContext, ByVal aSchemaType As RTCommSchemaType) As String
            Dim xmlUtil As CRTXmlHelpers = aRTContext.XmlHelpers
            Dim xml As String
            Select Case aSchemaType
                Case RTCommSchemaType.RTComm_Connect
                    xml = xmlUtil.GetInstanceXMLForm("HARTConnectRequest", True, Nothing)
                Case RTCommSchemaType.RTComm_Disconnect
                    xml = xmlUtil.GetInstanceXMLForm("HARTDisconnectRequest", True, Nothing)
                Case RTCommSchemaType.RTComm_Transaction
                    xml = xmlUtil.GetInstanceXMLForm("HARTTransactionRequest", True, Nothing)
                Case Else
                    Throw New InvalidOperationException("Invalid create request " & aSchemaType.ToString() & ".")
            End Select
            SchemaCommType = aSchemaType
            xmlUtil.ReplaceXMLFormTag(xml, "communicationReference", CommunicationReference, True)
            xmlUtil.ProcessXMLFormTagAttribute(xml, "fdt:systemTag", SystemTag)
            xmlUtil.ReplaceXMLFormTag(xml, "shortAddress", ShortAddress, True)
            xmlUtil.ReplaceXMLFormTag(xml, "commandNumber", CommandNumber, True)
            ' A packet without CommData sends an empty byte array, as a connect does.
            xmlUtil.ReplaceXMLFormTag(xml, "byteArray", If(CommData Is Nothing, New Byte() {}, CommData.Bytes), True)
            Return xml
        End Function

        ''' <summary>
        ''' Returns True when the document is a communication error or one of the four HART
        ''' responses, and False when it is none of these or cannot be read.
        ''' </summary>
        Public Overrides Function ReadXML(ByVal xmlString As String, ByVal RTContext As CRTContext) As Boolean
            Try
                Dim xmlUtil As CRTXmlHelpers = RTContext.XmlHelpers
                Dim doc As XmlDocument = xmlUtil.CreateDocFromXML(xmlString, False)
                Dim nsMngr As CRTXmlHelpers.FdtNamespaceManager = xmlUtil.GetFdtNamespaceManager(doc)
                nsMngr.AddNamespace("hart", HART_NAMESPACE)
                ' The communication error is checked before any HART element. When one is read,
                ' the packet becomes RTComm_Error and none of its other fields are read.
                If ReadFdtCommunicationErrorElement(RTContext, xmlUtil.SelectSingleNode(doc.DocumentElement, "fdt:CommunicationError", nsMngr, False)) Then
                    SchemaCommType = RTCommSchemaType.RTComm_Error
                    Return True
                End If
                ' The first of these elements found in the document sets the schema type. Only a
                ' transaction response carries a command number, a code, a status and data.
                For Each kind As KeyValuePair(Of String, RTCommSchemaType) In New Dictionary(Of String, RTCommSchemaType) From { _
                        {"ConnectResponse", RTCommSchemaType.RTComm_Connect_Rsp}, {"DisconnectResponse", RTCommSchemaType.RTComm_Disconnect_Rsp}, _
                        {"TransactionResponse", RTCommSchemaType.RTComm_Transaction_Rsp}, {"Abort", RTCommSchemaType.RTComm_Abort}}
                    Dim element As XmlNode = xmlUtil.SelectSingleNode(doc.DocumentElement, "hart:" & kind.Key, nsMngr, False)
                    If element IsNot Nothing Then
                        SchemaCommType = kind.Value
                        CommunicationReference = xmlUtil.ReadAttribute("communicationReference", element, Nothing, False)
                        If kind.Value = RTCommSchemaType.RTComm_Transaction_Rsp Then
                            CommandNumber = Byte.Parse(xmlUtil.ReadAttribute("commandNumber", element, Nothing, True))
                            ResponseCode = Byte.Parse(xmlUtil.ReadAttribute("responseCode", element, Nothing, True))
                            ' When the response has no deviceStatus attribute, the status is "0".
                            ' A missing or non-numeric command number or response code makes
                            ' Byte.Parse throw, which ends in the Catch.
                            DeviceStatus = Byte.Parse(If(xmlUtil.ReadAttribute("deviceStatus", element, Nothing, False), "0"))
                            Dim dataElement As XmlNode = xmlUtil.SelectSingleNode(element, "fdt:CommunicationData", nsMngr, False)
                            ' Without a CommunicationData element, CommData keeps whatever it held
                            ' before. A packet that is reused therefore needs Clear first.
                            If dataElement IsNot Nothing Then
                                CommData = New CRTByteStream With {.Bytes = CRTConvStr.HexStrToByteArray(xmlUtil.ReadAttribute("byteArray", dataElement, Nothing, True), False)}
                            End If
                        End If
                        Return True
                    End If
                Next
                Return False
            Catch ex As Exception
                ' Any exception is logged with the runtime's message and returns False, so the
                ' caller sees a parse failure the same way as an unknown document.
                RTContext.LogErrorMessage(Me.GetType().FullName & ": " & RTContext.GetRuntimeDictionaryMessage("xml_read_error") & vbNewLine & vbNewLine & ex.Message)
                Return False
            End Try
        End Function

    End Class

    ''' <summary>
    ''' The HART protocol of the frame's communication.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CCommHartProtocol
        Inherits CRTCommProtocol

        Public Overrides ReadOnly Property ProtocolId() As String
            Get
                ' The same GUID that CHartProtocolFactory passes to its base as the bus category,
                ' so the protocol and the factory name the same bus.
                Return CRTRegisterServices.GetProtocolGuid(CRTRegisterServices.RTCommProtocolId.Hart)
            End Get
        End Property

        Public Overrides Function CreatePacket() As CRTCommPacket
            ' A new packet on each call. CHartDtmCommand relies on it being a CCommHartPacket when
            ' it casts the result.
            Return New CCommHartPacket()
        End Function

    End Class

End Namespace
