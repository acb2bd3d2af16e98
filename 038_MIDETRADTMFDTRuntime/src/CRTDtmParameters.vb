Option Strict On
Option Explicit On

Imports System.Xml

''' <summary>
''' Parameters as FDT documents:
''' &lt;FDT&gt;&lt;DtmParameter&gt;&lt;Variable name label unit dataType value/&gt;...&lt;/DtmParameter&gt;&lt;/FDT&gt;.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTDtmParameters

    Public Function CreateXML(ByVal aRTContext As CRTContext, ByVal aParameters As IRTParameterList) As String
        Return CRTXmlWriter.Write(Sub(w As XmlWriter)
                                      w.WriteStartElement("DtmParameter")
                                      For i As Integer = 0 To aParameters.Count - 1
                                          WriteVariable(w, aParameters.Item(i))
                                      Next
                                      w.WriteEndElement()
                                  End Sub)
    End Function

    Friend Shared Sub WriteVariable(ByVal w As XmlWriter, ByVal aParameter As IRTParameter)
        w.WriteStartElement("Variable")
        w.WriteAttributeString("name", aParameter.Name)
        w.WriteAttributeString("label", aParameter.Label)
        w.WriteAttributeString("unit", aParameter.Unit)
        w.WriteAttributeString("dataType", aParameter.DataType)
        w.WriteAttributeString("value", aParameter.ValueText)
        w.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Sets the values of the document's variables. False when a variable is not in
    ''' aParameters or its value is refused; the other variables are still set.
    ''' </summary>
    Public Function ReadXML(ByVal aXml As String, ByVal aRTContext As CRTContext, ByVal aParameters As IRTParameterList) As Boolean
        Dim doc As XmlDocument = aRTContext.XmlHelpers.CreateDocFromXML(aXml, False)
        Dim result As Boolean = True
        For Each node As XmlNode In aRTContext.XmlHelpers.SelectNodes(doc.DocumentElement, "DtmParameter/Variable", True, Nothing)
            Dim parameter As IRTParameter = aParameters.Lookup(aRTContext.XmlHelpers.ReadAttribute("name", node, Nothing, True))
            If parameter Is Nothing OrElse Not aRTContext.DataModel.SetParameterValue(parameter, aRTContext.XmlHelpers.ReadAttribute("value", node, Nothing, True)) Then
                result = False
            End If
        Next
        Return result
    End Function

End Class

''' <summary>
''' The documentation of the data set as XHTML.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTDtmDocumentation

    ''' <summary>
    ''' aFormName "DTMDocEmpty" documents the parameters without values. The function call, when
    ''' given, names the documented function in the title.
    ''' </summary>
    Public Function CreateXML(ByVal aRTContext As CRTContext, ByVal aFormName As String, ByVal aParameters As IRTParameterList, Optional ByVal aFunctionCall As CRTFunctionCall = Nothing) As String
        Dim sb As New Text.StringBuilder()
        Using w As XmlWriter = XmlWriter.Create(sb, New XmlWriterSettings With {.OmitXmlDeclaration = True})
            w.WriteStartElement("html", "http://www.w3.org/1999/xhtml")
            w.WriteStartElement("body")
            Dim title As String = aRTContext.DtmDeviceInfo.DeviceVendor & " " & aRTContext.DtmDeviceInfo.DeviceName & " " & aRTContext.SystemTag
            If aFunctionCall IsNot Nothing Then title &= " - " & aFunctionCall.FunctionId
            w.WriteElementString("h1", title.Trim())
            w.WriteStartElement("table")
            For i As Integer = 0 To aParameters.Count - 1
                Dim parameter As IRTParameter = aParameters.Item(i)
                w.WriteStartElement("tr")
                w.WriteElementString("td", parameter.Label)
                w.WriteElementString("td", If(aFormName = "DTMDocEmpty", "", parameter.ValueText))
                w.WriteElementString("td", parameter.Unit)
                w.WriteEndElement()
            Next
            w.WriteEndElement()
            w.WriteEndElement()
            w.WriteEndElement()
        End Using
        Return sb.ToString()
    End Function

End Class

''' <summary>
''' Diagnosis of the data set: Compare checks the data set against the snapshot taken by
''' InitCompare; OnlineCompare checks it against the device.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTDiagnosis

    Private m_RTContext As CRTContext
    Private m_Snapshot As CRTPropertyBag

    Public Sub New(ByVal aRTContext As CRTContext)
        m_RTContext = aRTContext
    End Sub

    Private Function TakeSnapshot() As CRTPropertyBag
        Dim bag As New CRTPropertyBag()
        m_RTContext.DataModel.WriteToPropBag(bag)
        Return bag
    End Function

    Public Function InitCompare(ByVal aSystemTag As String) As Boolean
        m_Snapshot = TakeSnapshot()
        Return True
    End Function

    Public Function Compare() As Boolean
        If m_Snapshot Is Nothing Then Return False
        Dim current As CRTPropertyBag = TakeSnapshot()
        If current.Names.Count <> m_Snapshot.Names.Count Then Return False
        For Each name As String In current.Names
            If current.Read(name, Nothing) <> m_Snapshot.Read(name, Nothing) Then Return False
        Next
        Return True
    End Function

    Public Function ReleaseCompare() As Boolean
        Dim hadSnapshot As Boolean = m_Snapshot IsNot Nothing
        m_Snapshot = Nothing
        Return hadSnapshot
    End Function

    ''' <summary>
    ''' The device's values of the data set's parameters (the upload's commands), read without
    ''' changing the data set; Nothing when the device cannot be read. It waits for the answers:
    ''' the frame's channel answers every request, a failed one with a communication error.
    ''' </summary>
    Private Function ReadDeviceValues() As IDictionary(Of String, Object)
        Dim values As New Dictionary(Of String, Object)
        Dim finished As New Threading.ManualResetEvent(False)
        Dim bSuccess As Boolean = False
        If Not m_RTContext.DataModel.ReadDeviceValues(CRTContext.CreateInvokeId(), values, Sub(invokeId As String, abSuccess As Boolean)
                                                                                                  bSuccess = abSuccess
                                                                                                  finished.Set()
                                                                                              End Sub) Then Return Nothing
        finished.WaitOne()
        Return If(bSuccess, values, Nothing)
    End Function

    ''' <summary>
    ''' Compares the device with the data set: &lt;FDT&gt;&lt;OnlineCompare result="equal" or
    ''' "different"&gt;&lt;Variable name value/&gt;...&lt;/OnlineCompare&gt;&lt;/FDT&gt;, a Variable with
    ''' the device's value for each parameter that differs; "" when the device cannot be read.
    ''' </summary>
    Public Function OnlineCompare() As String
        Dim deviceValues As IDictionary(Of String, Object) = ReadDeviceValues()
        If deviceValues Is Nothing Then Return String.Empty
        Dim parameters As IRTParameterList = m_RTContext.DataModel.GetParameterList()
        Dim different As List(Of String) = (From entry In deviceValues Where Not Object.Equals(entry.Value, parameters.Lookup(entry.Key).Value) Select entry.Key).ToList()
        Return CRTXmlWriter.Write(Sub(w As XmlWriter)
                                      w.WriteStartElement("OnlineCompare")
                                      w.WriteAttributeString("result", If(different.Count = 0, "equal", "different"))
                                      For Each name As String In different
                                          w.WriteStartElement("Variable")
                                          w.WriteAttributeString("name", name)
                                          w.WriteAttributeString("value", Convert.ToString(deviceValues(name), Globalization.CultureInfo.InvariantCulture))
                                          w.WriteEndElement()
                                      Next
                                      w.WriteEndElement()
                                  End Sub)
    End Function

    ''' <summary>
    ''' Reads the device as OnlineCompare does and gives the status that its last response
    ''' carried: &lt;FDT&gt;&lt;DeviceStatus value/&gt;&lt;/FDT&gt;; "" when the device cannot be read.
    ''' </summary>
    Public Function ReadDeviceStatus() As String
        If ReadDeviceValues() Is Nothing Then Return String.Empty
        Return CRTXmlWriter.Write(Sub(w As XmlWriter)
                                      w.WriteStartElement("DeviceStatus")
                                      w.WriteAttributeString("value", m_RTContext.Communicator.LastResponse.DeviceStatus.ToString())
                                      w.WriteEndElement()
                                  End Sub)
    End Function

End Class
