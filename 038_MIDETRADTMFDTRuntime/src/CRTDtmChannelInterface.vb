Option Strict On
Option Explicit On

Imports System.Xml
Imports MIDETRA.DTM.Global.Tracing

''' <summary>
''' The FDT channel object of one process channel. Its parameters:
''' &lt;FDT&gt;&lt;Channel id name dataType signalType protected&gt;&lt;DpAddress api slot index bitPosition bitLength/&gt;&lt;/Channel&gt;&lt;/FDT&gt;;
''' the frame sets "protected" while the channel is assigned.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTDtmChannelInterface
    Implements Jigfdt.Fdt100.IFdtChannel

    ''' <summary>
    ''' Context whose XmlHelpers parse the frame's document in SetChannelParameters.
    ''' </summary>
    Private m_RTContext As CRTContext
    ''' <summary>
    ''' The process channel this object stands for. Its ChannelId is the channel path, and its
    ''' ChannelElement supplies every parameter value written and holds the protected flag that the
    ''' frame changes.
    ''' </summary>
    Private m_Channel As IRTChannel
    Private m_Tracer As CMethodTracer

    Public Sub New(ByVal aRTContext As CRTContext, ByVal aChannel As IRTChannel, ByVal aTracer As CMethodTracer)
        m_RTContext = aRTContext
        m_Channel = aChannel
        m_Tracer = aTracer
    End Sub

    ''' <summary>
    ''' The channel path is the channel id itself, the same value written as the id attribute by
    ''' GetChannelParameters.
    ''' </summary>
    Public Function GetChannelPath() As String Implements Jigfdt.Fdt100.IFdtChannel.GetChannelPath
        Return m_Channel.ChannelId
    End Function

    ''' <summary>
    ''' aParameterPath and aProtocolId are only passed to the tracer, so the same document is
    ''' returned for any value of them.
    ''' </summary>
    Public Function GetChannelParameters(ByVal aParameterPath As String, ByVal aProtocolId As String) As String Implements Jigfdt.Fdt100.IFdtChannel.GetChannelParameters
        m_Tracer.EnterMethod(Reflection.MethodBase.GetCurrentMethod(), aParameterPath, aProtocolId)
        Dim element As CRTChannelElement = m_Channel.ChannelElement
        Dim result As String = CRTXmlWriter.Write(Sub(w As XmlWriter)
                                                      w.WriteStartElement("Channel")
                                                      w.WriteAttributeString("id", m_Channel.ChannelId)
                                                      w.WriteAttributeString("name", element.Name)
                                                      w.WriteAttributeString("dataType", element.DataType.ToString())
                                                      ' Only eSTINPUT gives "input"; every other signal
                                                      ' type is written as "output".
                                                      w.WriteAttributeString("signalType", If(element.SignalType = CRTChannelElement.eSignalType.eSTINPUT, "input", "output"))
                                                      ' XmlConvert writes "true" or "false", the lexical
                                                      ' form that XmlConvert.ToBoolean in
                                                      ' SetChannelParameters reads back.
                                                      w.WriteAttributeString("protected", XmlConvert.ToString(element.ProtectedByChannelAssignment))
                                                      ' DpAddress is a child of Channel: the first of the
                                                      ' two WriteEndElement calls below closes DpAddress,
                                                      ' and the second closes Channel.
                                                      w.WriteStartElement("DpAddress")
                                                      w.WriteAttributeString("api", element.DpAddress.Api.ToString())
                                                      w.WriteAttributeString("slot", element.DpAddress.Slot.ToString())
                                                      w.WriteAttributeString("index", element.DpAddress.Index.ToString())
                                                      w.WriteAttributeString("bitPosition", element.DpAddress.BitPosition.ToString())
                                                      w.WriteAttributeString("bitLength", element.DpAddress.BitLength.ToString())
                                                      w.WriteEndElement()
                                                      w.WriteEndElement()
                                                  End Sub)
        m_Tracer.LeaveMethod(result)
        Return result
    End Function

    ''' <summary>
    ''' Only the protected attribute of the Channel element is taken from the whole document; id,
    ''' name, types and address are left as they are.
    ''' </summary>
    Public Function SetChannelParameters(ByVal aParameterPath As String, ByVal aProtocolId As String, ByVal aXmlDocument As String) As Boolean Implements Jigfdt.Fdt100.IFdtChannel.SetChannelParameters
        m_Tracer.EnterMethod(Reflection.MethodBase.GetCurrentMethod(), aParameterPath, aProtocolId, aXmlDocument)
        Dim result As Boolean = False
        Try
            Dim doc As XmlDocument = m_RTContext.XmlHelpers.CreateDocFromXML(aXmlDocument, False)
            Dim node As XmlNode = m_RTContext.XmlHelpers.SelectSingleNode(doc.DocumentElement, "Channel", Nothing, True)
            ' The text is converted before it is assigned, so a value that XmlConvert.ToBoolean
            ' rejects, such as "yes", throws and leaves the flag unchanged.
            m_Channel.ChannelElement.ProtectedByChannelAssignment = XmlConvert.ToBoolean(m_RTContext.XmlHelpers.ReadAttribute("protected", node, Nothing, True))
            result = True
        Catch ex As Exception
            m_Tracer.ReportException(ex)
        Finally
            ' Runs on both success and failure, so every EnterMethod gets its LeaveMethod with the
            ' final result.
            m_Tracer.LeaveMethod(result)
        End Try
        Return result
    End Function

End Class

''' <summary>
''' The channel objects handed to the frame.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTFdtChannelCollection
    Implements Jigfdt.Fdt100.IFdtChannelCollection

    ''' <summary>
    ''' m_Channels and m_Ids are parallel lists. AddChannel appends to both, so position n in one
    ''' belongs to position n in the other.
    ''' </summary>
    Private m_Channels As New List(Of Object)
    Private m_Ids As New List(Of String)

    Public Sub AddChannel(ByVal aChannel As Object, ByVal aChannelId As String)
        m_Channels.Add(aChannel)
        m_Ids.Add(aChannelId)
    End Sub

    Public ReadOnly Property Count() As Integer Implements Jigfdt.Fdt100.IFdtChannelCollection.Count
        Get
            Return m_Channels.Count
        End Get
    End Property

    ''' <summary>
    ''' The channel at a position (Integer) or with a channel id (String).
    ''' </summary>
    Public Function Item(ByVal aIndex As Object) As Object Implements Jigfdt.Fdt100.IFdtChannelCollection.Item
        ' Example: after AddChannel(a, "C1") and AddChannel(b, "C2"), Item("C2") finds position 1
        ' and returns b, and Item(0) returns a.
        If TypeOf aIndex Is String Then
            ' IndexOf returns the first match, so with a duplicate id the channel added earlier
            ' wins. An unknown id gives Nothing instead of an error.
            Dim position As Integer = m_Ids.IndexOf(CStr(aIndex))
            If position < 0 Then Return Nothing
            Return m_Channels(position)
        End If
        ' Any non-String key is converted with CInt and used as a zero-based position. A position
        ' outside 0 to Count - 1 throws from the list.
        Return m_Channels(CInt(aIndex))
    End Function

End Class
