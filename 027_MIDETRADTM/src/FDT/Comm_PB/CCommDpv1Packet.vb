' Represents one PROFIBUS DPV1 communication packet and converts it to and from the XML exchanged
' with the communication DTM. CreateXML picks a request template by schema type and fills it from
' the address fields, communication reference, system tag and CommData. ReadXML works the other
' way: it finds which element the incoming XML holds, sets SchemaCommType and copies only the
' attributes that element carries. Both methods log failures through the CRTContext and signal
' them by return value (empty string or False) instead of throwing. ConvertProfibusErrorCode
' normalizes the errorCode attribute to exactly three bytes.
Option Strict On
Option Explicit On

Imports MIDETRA.DTM.FDT.Runtime
Imports MIDETRA.DTM.FDT.Runtime.Comm
Namespace FDT.Comm_PB
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CCommDpv1Packet
        Inherits CRTCommPacket
        ''' <summary>
        ''' Api and BusAddress are filled by the Connect/Disconnect branches of ReadXML, Slot and
        ''' Index by the Read/Write branches; CreateXML writes all four into every request.
        ''' </summary>
        Public Api As Byte
        Public BusAddress As Byte
        Public Slot As Byte
        Public Index As Byte
        ''' <summary>
        ''' Three bytes after ConvertProfibusErrorCode, or Nothing when no errorCode was present;
        ''' ClearMyClassFields does not reset it, so it keeps its last value after Clear.
        ''' </summary>
        Public ErrorCodes As Byte()

        Public Sub New()
            ClearMyClassFields()
        End Sub

        ''' <summary>
        ''' Resets only the four address bytes; used by New and by Clear after the base class has
        ''' cleared its own state.
        ''' </summary>
        Private Sub ClearMyClassFields()
            Api = 0
            BusAddress = 0
            Slot = 0
            Index = 0
        End Sub
        Private Function ConvertProfibusErrorCode(ByVal aStrHexCoded As String) As Byte()
            ' An absent or empty errorCode means no error information and yields Nothing rather
            ' than three zero bytes.
            If aStrHexCoded Is Nothing OrElse aStrHexCoded.Length = 0 Then
                Return Nothing
            Else
                Dim byErrCodeBytes() As Byte = CRTConvStr.HexStrToByteArray(aStrHexCoded, False)
                ' Another length is accepted only if every byte is zero, and is then replaced by
                ' three zero bytes: decoded bytes 0,0 become 0,0,0, while 1,0 keep length 2 and
                ' reach the throw below.
                If byErrCodeBytes.Length > 0 AndAlso byErrCodeBytes.Length <> 3 Then
                    'All bytes should be zero; this is a coding error within the communication DTM
                    Dim byZeroCount As Integer = 0
                    For iInd As Integer = 0 To byErrCodeBytes.Length - 1
                        If byErrCodeBytes(iInd) = 0 Then byZeroCount += 1
                    Next iInd
                    If byZeroCount = byErrCodeBytes.Length Then
                        ReDim byErrCodeBytes(2)
                    End If
                End If
                ' Also rejects a decoded length of 0; the exception propagates to ReadXML, whose
                ' catch turns it into a logged False.
                If byErrCodeBytes.Length <> 3 Then
                    Throw New ApplicationException(String.Format( _
                        "Invalid PROFIBUS error code '{0}' received from communication DTM.", _
                        aStrHexCoded))
                End If
                Return byErrCodeBytes
            End If
        End Function

        Public Overrides Sub Clear()
            MyBase.Clear()
            ClearMyClassFields()
        End Sub

        Public Overrides Function CreateXML(ByVal aRTContext As CRTContext, ByVal aSchemaType As RTCommSchemaType) As String
            Dim sRet As String = String.Empty
            Dim astrXMLString As String
            Dim objXmlUtil As CRTXmlHelpers
            Dim iCommDataLen As Integer

            Try
                objXmlUtil = aRTContext.XmlHelpers

                ' Set before the template is chosen, so SchemaCommType keeps the requested type
                ' even when Case Else throws.
                Me.SchemaCommType = aSchemaType
                ' Only the five request types have templates; response, error and undefined types
                ' go to Case Else, and the catch turns that into an empty string.
                Select Case aSchemaType
                    Case RTCommSchemaType.RTComm_Connect
                        astrXMLString = objXmlUtil.GetInstanceXMLForm("DPV1ConnectRequest", True, Nothing)
                    Case RTCommSchemaType.RTComm_Disconnect
                        astrXMLString = objXmlUtil.GetInstanceXMLForm("DPV1DisconnectRequest", True, Nothing)
                    Case RTCommSchemaType.RTComm_Read
                        astrXMLString = objXmlUtil.GetInstanceXMLForm("DPV1ReadRequest", True, Nothing)
                    Case RTCommSchemaType.RTComm_Write
                        astrXMLString = objXmlUtil.GetInstanceXMLForm("DPV1WriteRequest", True, Nothing)
                    Case RTCommSchemaType.RTComm_Abort
                        astrXMLString = objXmlUtil.GetInstanceXMLForm("DPV1Abort", True, Nothing)
                    Case Else
                        Throw New InvalidOperationException("Invalid create request " & _
                            System.Enum.GetName(aSchemaType.GetType(), aSchemaType) & ".")
                End Select

                'Set header information
                objXmlUtil.ReplaceXMLFormTag(astrXMLString, "communicationReference", Me.CommunicationReference, True)
                objXmlUtil.ProcessXMLFormTagAttribute(astrXMLString, "fdt:systemTag", Me.SystemTag)

                ' All four address fields are passed to ReplaceXMLFormTag for every request type,
                ' whichever of them the chosen template contains.
                objXmlUtil.ReplaceXMLFormTag(astrXMLString, "api", Me.Api, True)
                objXmlUtil.ReplaceXMLFormTag(astrXMLString, "busAddress", Me.BusAddress, True)
                objXmlUtil.ReplaceXMLFormTag(astrXMLString, "slot", Me.Slot, True)
                objXmlUtil.ReplaceXMLFormTag(astrXMLString, "index", Me.Index, True)

                ' Without CommData the byteArray element goes to ExtractXMLFormTaggedElement
                ' instead of being filled; the length it reports into iCommDataLen is not used
                ' afterwards.
                If Me.CommData Is Nothing Then
                    objXmlUtil.ExtractXMLFormTaggedElement(astrXMLString, "byteArray", iCommDataLen)
                Else
                    objXmlUtil.ReplaceXMLFormTag(astrXMLString, "byteArray", Me.CommData.Bytes, True)
                End If

                objXmlUtil = Nothing

                sRet = astrXMLString
            Catch ex As Exception
                sRet = String.Empty
                aRTContext.LogErrorMessage(Me.GetType().FullName & ": " & _
                    aRTContext.GetRuntimeDictionaryMessage("xml_create_error") & vbNewLine & vbNewLine & ex.Message)
            End Try
            Return sRet
        End Function

        Public Overrides Function ReadXML(ByVal xmlString As String, ByVal RTContext As CRTContext) As Boolean
            Dim bRet As Boolean = False
            Dim objXmlDoc As Xml.XmlDocument
            Dim objXmlNsMngr As CRTXmlHelpers.FdtNamespaceManager
            Dim objXmlUtil As CRTXmlHelpers
            Dim objPacketElement As Xml.XmlNode
            Dim objCommDataElement As Xml.XmlNode
            ' Static, so the same byte stream object is reused by every later ReadXML call on this
            ' packet that carries CommunicationData; its Bytes are replaced in place rather than a
            ' new stream being allocated.
            Static objCommDataStream As CRTByteStream
            Dim strBusyState As String
            Dim byUdtErrorCodes() As Byte
            Try
                objXmlUtil = RTContext.XmlHelpers
                objXmlDoc = objXmlUtil.CreateDocFromXML(xmlString, False)

                'Add additional namespace definition(s) to namespace manager
                objXmlNsMngr = objXmlUtil.GetFdtNamespaceManager(objXmlDoc)
                ' Binds the PbDpv1Comm prefix that every later element query depends on.
                objXmlNsMngr.AddNamespace("PbDpv1Comm", "x-schema:FDTProfibusDPV1CommunicationSchema.xml")

                ' Stays Undefined only if no known element is found, the one path that falls
                ' through to return False without logging.
                Me.SchemaCommType = RTCommSchemaType.RTComm_Undefined

                'Get fdt:CommunicationError element if available
                objPacketElement = objXmlUtil.SelectSingleNode(objXmlDoc.DocumentElement, _
                    "fdt:CommunicationError", objXmlNsMngr, False)
                ' A communication error takes precedence; when ReadFdtCommunicationErrorElement
                ' reports True, nothing else is read from the XML.
                If (ReadFdtCommunicationErrorElement(RTContext, objPacketElement)) Then
                    Me.SchemaCommType = RTCommSchemaType.RTComm_Error
                    Return True
                End If

                'Check for read response elements
                objPacketElement = objXmlUtil.SelectSingleNode(objXmlDoc.DocumentElement, _
                    "PbDpv1Comm:ReadResponse", objXmlNsMngr, False)
                ' The response is looked for before the request, so a document holding both is
                ' read as a response.
                If (Not objPacketElement Is Nothing) Then
                    Me.SchemaCommType = RTCommSchemaType.RTComm_Read_Rsp
                Else
                    'Check for read request element
                    objPacketElement = objXmlUtil.SelectSingleNode(objXmlDoc.DocumentElement, _
                        "PbDpv1Comm:ReadRequest", objXmlNsMngr, False)
                    If (Not objPacketElement Is Nothing) Then
                        Me.SchemaCommType = RTCommSchemaType.RTComm_Read
                    End If
                End If
                ' The read branch sets Slot, Index, the reference, ErrorCodes and CommData but
                ' leaves Api and BusAddress as they were; a value over 255 makes CByte throw and
                ' the whole read return False.
                If (Not objPacketElement Is Nothing) Then

                    Me.Slot = CByte(objXmlUtil.ReadAttribute("slot", objPacketElement, Nothing, True))
                    Me.Index = CByte(objXmlUtil.ReadAttribute("index", objPacketElement, Nothing, True))

                    Me.CommunicationReference = objXmlUtil.ReadAttribute("communicationReference", _
                        objPacketElement, Nothing, True)

                    ' Passed straight to ConvertProfibusErrorCode, which maps a Nothing or empty
                    ' value to Nothing and a malformed one to an exception.
                    strBusyState = objXmlUtil.ReadAttribute("errorCode", objPacketElement, Nothing, False)
                    Me.ErrorCodes = ConvertProfibusErrorCode(strBusyState)

                    objCommDataElement = objXmlUtil.SelectSingleNode(objPacketElement, "fdt:CommunicationData", objXmlNsMngr, False)
                    ' CommData is touched only when a CommunicationData element exists; otherwise
                    ' it keeps what it held from earlier calls.
                    If (Not objCommDataElement Is Nothing) Then
                        Me.CommData = objCommDataStream
                        If (Me.CommData Is Nothing) Then
                            Me.CommData = New CRTByteStream()
                            objCommDataStream = Me.CommData
                        End If
                        Me.CommData.Bytes = CRTConvStr.HexStrToByteArray( _
                            objXmlUtil.ReadAttribute("byteArray", objCommDataElement, Nothing, True), False)
                    End If

                    Return True
                End If

                'Check for write response elements
                objPacketElement = objXmlUtil.SelectSingleNode(objXmlDoc.DocumentElement, _
                    "PbDpv1Comm:WriteResponse", objXmlNsMngr, False)
                If (Not objPacketElement Is Nothing) Then
                    Me.SchemaCommType = RTCommSchemaType.RTComm_Write_Rsp
                Else
                    'Check for write request element
                    objPacketElement = objXmlUtil.SelectSingleNode(objXmlDoc.DocumentElement, _
                        "PbDpv1Comm:WriteRequest", objXmlNsMngr, False)
                    If (Not objPacketElement Is Nothing) Then
                        Me.SchemaCommType = RTCommSchemaType.RTComm_Write
                    End If
                End If
                ' Field handling matches the read branch and only SchemaCommType differs, so a
                ' change to one branch usually needs the same change in the other.
                If (Not objPacketElement Is Nothing) Then

                    Me.Slot = CByte(objXmlUtil.ReadAttribute("slot", objPacketElement, Nothing, True))
                    Me.Index = CByte(objXmlUtil.ReadAttribute("index", objPacketElement, Nothing, True))

                    Me.CommunicationReference = objXmlUtil.ReadAttribute("communicationReference", _
                        objPacketElement, Nothing, True)

                    strBusyState = objXmlUtil.ReadAttribute("errorCode", objPacketElement, Nothing, False)
                    Me.ErrorCodes = ConvertProfibusErrorCode(strBusyState)

                    objCommDataElement = objXmlUtil.SelectSingleNode(objPacketElement, "fdt:CommunicationData", objXmlNsMngr, False)
                    If (Not objCommDataElement Is Nothing) Then
                        Me.CommData = objCommDataStream
                        If (Me.CommData Is Nothing) Then
                            Me.CommData = New CRTByteStream()
                            objCommDataStream = Me.CommData
                        End If
                        Me.CommData.Bytes = CRTConvStr.HexStrToByteArray( _
                            objXmlUtil.ReadAttribute("byteArray", objCommDataElement, Nothing, True), False)
                    End If

                    Return True
                End If

                'Get Connect response elements
                objPacketElement = objXmlUtil.SelectSingleNode(objXmlDoc.DocumentElement, _
                    "PbDpv1Comm:ConnectResponse", objXmlNsMngr, False)
                If (Not objPacketElement Is Nothing) Then
                    Me.SchemaCommType = RTCommSchemaType.RTComm_Connect_Rsp
                Else
                    'Get connect request elements
                    objPacketElement = objXmlUtil.SelectSingleNode(objXmlDoc.DocumentElement, _
                        "PbDpv1Comm:ConnectRequest", objXmlNsMngr, False)
                    If (Not objPacketElement Is Nothing) Then
                        Me.SchemaCommType = RTCommSchemaType.RTComm_Connect
                    End If
                End If
                ' Connect sets Api, BusAddress and the system tag but not Slot, Index or CommData;
                ' here the communication reference is read with False as last argument, unlike in
                ' the read and write branches.
                If (Not objPacketElement Is Nothing) Then

                    Me.Api = CByte(objXmlUtil.ReadAttribute("api", objPacketElement, Nothing, True))
                    Me.BusAddress = CByte(objXmlUtil.ReadAttribute("busAddress", objPacketElement, Nothing, True))

                    Me.SystemTag = objXmlUtil.ReadAttribute("fdt:systemTag", objPacketElement, Nothing, False)

                    Me.CommunicationReference = objXmlUtil.ReadAttribute("communicationReference", _
                        objPacketElement, Nothing, False)

                    byUdtErrorCodes = ConvertProfibusErrorCode( _
                        objXmlUtil.ReadAttribute("errorCode", objPacketElement, Nothing, False))
                    Me.ErrorCodes = byUdtErrorCodes

                    Return True
                End If

                'Get Disconnect response elements
                objPacketElement = objXmlUtil.SelectSingleNode(objXmlDoc.DocumentElement, _
                    "PbDpv1Comm:DisconnectResponse", objXmlNsMngr, False)
                If (Not objPacketElement Is Nothing) Then
                    Me.SchemaCommType = RTCommSchemaType.RTComm_Disconnect_Rsp
                Else
                    'Get Disconnect request elements
                    objPacketElement = objXmlUtil.SelectSingleNode(objXmlDoc.DocumentElement, _
                        "PbDpv1Comm:DisconnectRequest", objXmlNsMngr, False)
                    If (Not objPacketElement Is Nothing) Then
                        Me.SchemaCommType = RTCommSchemaType.RTComm_Disconnect
                    End If
                End If
                ' Disconnect copies the same fields as Connect except the system tag.
                If (Not objPacketElement Is Nothing) Then

                    Me.Api = CByte(objXmlUtil.ReadAttribute("api", objPacketElement, Nothing, True))
                    Me.BusAddress = CByte(objXmlUtil.ReadAttribute("busAddress", objPacketElement, Nothing, True))

                    Me.CommunicationReference = objXmlUtil.ReadAttribute("communicationReference", _
                        objPacketElement, Nothing, False)

                    byUdtErrorCodes = ConvertProfibusErrorCode( _
                        objXmlUtil.ReadAttribute("errorCode", objPacketElement, Nothing, False))
                    Me.ErrorCodes = byUdtErrorCodes

                    Return True
                End If

                'Check for abort request/response element
                objPacketElement = objXmlUtil.SelectSingleNode(objXmlDoc.DocumentElement, _
                    "PbDpv1Comm:Abort", objXmlNsMngr, False)
                ' An Abort element sets only the type; no attributes are copied.
                If (Not objPacketElement Is Nothing) Then
                    Me.SchemaCommType = RTCommSchemaType.RTComm_Abort
                    Return True
                End If

                ' Reached only when no known element matched; bRet is still False, so the caller
                ' gets False with SchemaCommType Undefined.
                objXmlUtil = Nothing

            Catch Ex As Exception
                ' Parse errors, CByte overflow and the error-code exception all end here, are
                ' logged with the packet's type name and produce False.
                bRet = False
                RTContext.LogErrorMessage(Me.GetType().FullName & ": " & _
                    RTContext.GetRuntimeDictionaryMessage("xml_read_error") & vbNewLine & vbNewLine & Ex.Message)
            End Try

            Return bRet
        End Function

    End Class

End Namespace
