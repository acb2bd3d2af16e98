Option Strict On
Option Explicit On

Imports System.Xml

Namespace Comm

    ''' <summary>
    ''' The kinds of FDT communication XML documents.
    ''' </summary>
    Public Enum RTCommSchemaType
        RTComm_Undefined
        RTComm_Connect
        RTComm_Connect_Rsp
        RTComm_Disconnect
        RTComm_Disconnect_Rsp
        RTComm_Read
        RTComm_Read_Rsp
        RTComm_Write
        RTComm_Write_Rsp
        RTComm_Transaction
        RTComm_Transaction_Rsp
        RTComm_Abort
        RTComm_Error
    End Enum

    ''' <summary>
    ''' One FDT communication document of a protocol: the fields common to every protocol.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public MustInherit Class CRTCommPacket

        ''' <summary>
        ''' The content of an fdt:CommunicationError element.
        ''' </summary>
        Public Class RTFdtCommErrorInfo
            Public CommunicationError As String = ""
            Public Description As String = ""
        End Class

        Private m_SchemaCommType As RTCommSchemaType = RTCommSchemaType.RTComm_Undefined
        Public CommunicationReference As String
        Public SystemTag As String
        Public CommData As CRTByteStream
        Public ErrorInfo As RTFdtCommErrorInfo
        ''' <summary>
        ''' The device's status that a response carries (HART: the field device status).
        ''' </summary>
        Public DeviceStatus As Byte

        Public Property SchemaCommType() As RTCommSchemaType
            Get
                Return m_SchemaCommType
            End Get
            Set(ByVal value As RTCommSchemaType)
                m_SchemaCommType = value
            End Set
        End Property

        Public Overridable Sub Clear()
            m_SchemaCommType = RTCommSchemaType.RTComm_Undefined
            CommunicationReference = ""
            SystemTag = ""
            CommData = Nothing
            ErrorInfo = Nothing
        End Sub

        Public MustOverride Function CreateXML(ByVal aRTContext As CRTContext, ByVal aSchemaType As RTCommSchemaType) As String

        Public MustOverride Function ReadXML(ByVal xmlString As String, ByVal RTContext As CRTContext) As Boolean

        ''' <summary>
        ''' Reads an fdt:CommunicationError element into ErrorInfo. Returns False when aErrorElement
        ''' is Nothing.
        ''' </summary>
        Protected Function ReadFdtCommunicationErrorElement(ByVal aRTContext As CRTContext, ByVal aErrorElement As XmlNode) As Boolean
            If aErrorElement Is Nothing Then
                Return False
            End If
            ErrorInfo = New RTFdtCommErrorInfo()
            ErrorInfo.CommunicationError = aRTContext.XmlHelpers.ReadAttribute("communicationError", aErrorElement, Nothing, False)
            ErrorInfo.Description = aRTContext.XmlHelpers.ReadAttribute("description", aErrorElement, Nothing, False)
            Return True
        End Function

    End Class

    ''' <summary>
    ''' A protocol of the frame's communication: creates the packets and knows its protocol id.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public MustInherit Class CRTCommProtocol

        Private m_nBusyRetryCount As Integer = 0

        ''' <summary>
        ''' How often a transaction that the frame answers with a communication error is sent again.
        ''' </summary>
        Public Property BusyRetryCount() As Integer
            Get
                Return m_nBusyRetryCount
            End Get
            Set(ByVal value As Integer)
                m_nBusyRetryCount = value
            End Set
        End Property

        ''' <summary>
        ''' The protocol id (GUID) passed with the connect request.
        ''' </summary>
        Public MustOverride ReadOnly Property ProtocolId() As String

        Public MustOverride Function CreatePacket() As CRTCommPacket

    End Class

    ''' <summary>
    ''' One request/response exchange with the device, as the communicator runs it.
    ''' </summary>
    Public Interface IRTCommTransaction
        ''' <summary>
        ''' Returns the request; its SchemaCommType selects the kind of document.
        ''' </summary>
        Function CreateRequest(ByVal aProtocol As CRTCommProtocol) As CRTCommPacket
        ''' <summary>
        ''' Takes over the response; False ends the transactions as failed.
        ''' </summary>
        Function ProcessResponse(ByVal aResponse As CRTCommPacket) As Boolean
    End Interface

End Namespace
