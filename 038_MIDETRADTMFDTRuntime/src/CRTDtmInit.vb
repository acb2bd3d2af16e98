Option Strict On
Option Explicit On

Imports System.Data
Imports System.Xml

''' <summary>
''' A device type of the DTM: identification, names and data set formats. The device types
''' that the DTM supports are the rows of the _VERSION table in XMLData\DTMDataModel.xml.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTDtmInit

    ''' <summary>
    ''' An FDT data set format: its GUID, description and scope.
    ''' </summary>
    Public Class RTDataSetFormat
        ''' <summary>
        ''' The data set format GUID as read from a document, a property bag or the _VERSION table;
        ''' it is empty when none is known.
        ''' </summary>
        Public ID As String
        Public Description As String
        ''' <summary>
        ''' Every RTDataSetFormat created in this file gets "" as Description and Nothing as Scope;
        ''' only the ID carries a value.
        ''' </summary>
        Public Scope As String

        Public Sub New(ByVal aId As String, ByVal aDescription As String, ByVal aScope As String)
            ID = aId
            Description = aDescription
            Scope = aScope
        End Sub
    End Class

    ''' <summary>
    ''' Each property bag key of this class has this prefix, e.g. "DtmInit.ManufacturerId".
    ''' </summary>
    Private Const PROPBAG_PREFIX As String = "DtmInit."

    ''' <summary>
    ''' The document and table readers parse this from text with Integer.Parse, so there a missing
    ''' or non-numeric value stops the read with an exception.
    ''' </summary>
    Public ManufacturerId As Integer
    Public DeviceTypeId As Integer
    ''' <summary>
    ''' The string fields start as "" and not Nothing, so WriteElement and the comparisons in
    ''' GetMatchingDeviceInformation work on a fresh instance.
    ''' </summary>
    Public SubDeviceType As String = ""
    Public DeviceVersion As String = ""
    Public DeviceName As String = ""
    Public DeviceVendor As String = ""
    Public DeviceDate As String = ""
    Public DeviceDescriptor As String = ""
    Public DeviceTypeInformation As String = ""
    Public DeviceTypeInformationPath As String = ""
    Public ClassificationId As String = ""
    Public DtmDevTypeID As String = ""
    Public DtmDevTypeIDVersion As String = ""
    ''' <summary>
    ''' The array fields stay Nothing until set. Of them, FromVersionRow fills only
    ''' BusCategoryObjects and LanguageIds.
    ''' </summary>
    Public DeviceIcons As String()
    Public DtmDocuments As String()
    Public DeviceBitmaps As String()
    Public DeviceTypeVariants As String()
    Public LanguageIds As Integer()
    Public BusCategoryObjects As String()
    ''' <summary>
    ''' Starts with an empty ID, which makes WriteElement leave out the dataSetFormat attribute.
    ''' </summary>
    Public CurrentDataSetFormat As New RTDataSetFormat("", "", Nothing)
    Public SupportedDataSetFormats As RTDataSetFormat()

    ''' <summary>
    ''' The GUIDs of the bus categories of the device type.
    ''' </summary>
    Public ReadOnly Property BusCategories() As String()
        Get
            ' Hands out an empty array instead of Nothing, so String.Join in WriteElement gives ""
            ' for a device type without bus categories.
            If BusCategoryObjects Is Nothing Then Return New String() {}
            Return BusCategoryObjects
        End Get
    End Property

    ''' <summary>
    ''' Reads the device type from an FDT document with a DtmDeviceType element.
    ''' </summary>
    Public Function ReadXML(ByVal aXml As String, ByVal aRTContext As CRTContext) As Boolean
        ' The helper locates the DtmDeviceType element in aXml and hands it to ReadElement, which
        ' fills this instance in place.
        Return aRTContext.XmlHelpers.ReadElement(aXml, "//DtmDeviceType", True, aRTContext, GetType(CRTDtmInit), _
                                                 Sub(node As XmlNode) ReadElement(aRTContext, node))
    End Function

    Friend Sub ReadElement(ByVal aRTContext As CRTContext, ByVal aNode As XmlNode)
        With aRTContext.XmlHelpers
            ' An absent or non-numeric id throws here and the read does not complete;
            ' ManufacturerId may already hold its new value when DeviceTypeId fails.
            ManufacturerId = Integer.Parse(.ReadAttribute("manufacturerId", aNode, Nothing, True))
            DeviceTypeId = Integer.Parse(.ReadAttribute("deviceTypeId", aNode, Nothing, True))
            ' If(x, "") turns an attribute that comes back as Nothing into "", so an omitted
            ' optional attribute compares equal to an empty table cell.
            SubDeviceType = If(.ReadAttribute("subDeviceType", aNode, Nothing, False), "")
            DeviceVersion = If(.ReadAttribute("deviceVersion", aNode, Nothing, False), "")
            ' Only the format ID is taken. Name, vendor and busCategories, which WriteElement
            ' writes, are not read here and keep their current values.
            CurrentDataSetFormat = New RTDataSetFormat(If(.ReadAttribute("dataSetFormat", aNode, Nothing, False), ""), "", Nothing)
        End With
    End Sub

    ''' <summary>
    ''' Writes the element DtmDeviceType with the identification and names.
    ''' </summary>
    Friend Sub WriteElement(ByVal aWriter As XmlWriter)
        ' Writes one device type as one element; CRTDtmInformation.CreateXML calls it for each
        ' supported type, and CRTDtmDeviceTypeIdent.CreateXML calls it for the matched one.
        aWriter.WriteStartElement("DtmDeviceType")
        aWriter.WriteAttributeString("manufacturerId", ManufacturerId.ToString())
        aWriter.WriteAttributeString("deviceTypeId", DeviceTypeId.ToString())
        aWriter.WriteAttributeString("subDeviceType", SubDeviceType)
        aWriter.WriteAttributeString("deviceVersion", DeviceVersion)
        aWriter.WriteAttributeString("name", DeviceName)
        aWriter.WriteAttributeString("vendor", DeviceVendor)
        ' Omitted when no format is known, instead of being written as an empty attribute.
        If CurrentDataSetFormat.ID <> "" Then aWriter.WriteAttributeString("dataSetFormat", CurrentDataSetFormat.ID)
        ' Joined with ";", so {"A","B"} gives busCategories="A;B", the same separator that
        ' FromVersionRow splits on.
        aWriter.WriteAttributeString("busCategories", String.Join(";", BusCategories))
        aWriter.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Mirrors WriteToPropBag key by key. A missing key gives 0 for the ids and "" for the texts,
    ''' so an empty bag yields an empty device type instead of an error.
    ''' </summary>
    Public Sub ReadFromPropBag(ByVal aPropBag As CRTPropertyBag)
        ManufacturerId = Integer.Parse(aPropBag.Read(PROPBAG_PREFIX & "ManufacturerId", "0"))
        DeviceTypeId = Integer.Parse(aPropBag.Read(PROPBAG_PREFIX & "DeviceTypeId", "0"))
        SubDeviceType = aPropBag.Read(PROPBAG_PREFIX & "SubDeviceType", "")
        DeviceVersion = aPropBag.Read(PROPBAG_PREFIX & "DeviceVersion", "")
        ' Only the format ID is stored, so Description and Scope come back as "" and Nothing.
        CurrentDataSetFormat = New RTDataSetFormat(aPropBag.Read(PROPBAG_PREFIX & "DataSetFormat", ""), "", Nothing)
    End Sub

    ''' <summary>
    ''' Stores only the identification: the ids, sub type, version and format ID. The names and the
    ''' arrays are not written to the bag.
    ''' </summary>
    Public Sub WriteToPropBag(ByVal aPropBag As CRTPropertyBag)
        aPropBag.Write(PROPBAG_PREFIX & "ManufacturerId", ManufacturerId.ToString())
        aPropBag.Write(PROPBAG_PREFIX & "DeviceTypeId", DeviceTypeId.ToString())
        aPropBag.Write(PROPBAG_PREFIX & "SubDeviceType", SubDeviceType)
        aPropBag.Write(PROPBAG_PREFIX & "DeviceVersion", DeviceVersion)
        aPropBag.Write(PROPBAG_PREFIX & "DataSetFormat", CurrentDataSetFormat.ID)
    End Sub

    ''' <summary>
    ''' Returns the supported device type with the same manufacturer id, device type id and
    ''' sub device type (and version, when given), or Nothing.
    ''' </summary>
    Public Function GetMatchingDeviceInformation(ByVal aRTContext As CRTContext) As CRTDtmInit
        ' Checks the supported types in _VERSION table order and returns the first match.
        For Each deviceType As CRTDtmInit In aRTContext.DtmInformation.DtmDeviceTypes
            ' An empty DeviceVersion on this instance matches any version: a request with no
            ' version finds the first row with those ids, whatever its version, while version
            ' "2.0" accepts only a row with "2.0". The sub device type must match exactly, ""
            ' included.
            If deviceType.ManufacturerId = ManufacturerId AndAlso deviceType.DeviceTypeId = DeviceTypeId AndAlso _
               deviceType.SubDeviceType = SubDeviceType AndAlso (DeviceVersion = "" OrElse deviceType.DeviceVersion = DeviceVersion) Then
                Return deviceType
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates a device type from a row of the _VERSION table.
    ''' </summary>
    Friend Shared Function FromVersionRow(ByVal aRow As DataRow) As CRTDtmInit
        ' Each row gives a new instance, so the objects in DtmDeviceTypes share no state with one
        ' another or with a request.
        Dim deviceType As New CRTDtmInit()
        ' GetItem gives "" for a missing column or cell, and Integer.Parse rejects "", so a row
        ' lacking either id throws.
        deviceType.ManufacturerId = Integer.Parse(GetItem(aRow, "manufacturerId"))
        deviceType.DeviceTypeId = Integer.Parse(GetItem(aRow, "deviceTypeId"))
        deviceType.SubDeviceType = GetItem(aRow, "subDeviceType")
        ' The table column is named version, not deviceVersion.
        deviceType.DeviceVersion = GetItem(aRow, "version")
        deviceType.DeviceName = GetItem(aRow, "deviceName")
        deviceType.DeviceVendor = GetItem(aRow, "deviceVendor")
        deviceType.CurrentDataSetFormat = New RTDataSetFormat(GetItem(aRow, "dataSetFormat"), "", Nothing)
        ' An empty or missing busCategory leaves BusCategoryObjects Nothing, which BusCategories
        ' then turns into an empty array.
        If GetItem(aRow, "busCategory") <> "" Then
            deviceType.BusCategoryObjects = GetItem(aRow, "busCategory").Split(";"c)
        End If
        If GetItem(aRow, "languageIds") <> "" Then
            ' "7;9" becomes {7, 9}; an empty part, as in "7;;9", fails Integer.Parse and throws.
            deviceType.LanguageIds = Array.ConvertAll(GetItem(aRow, "languageIds").Split(";"c), Function(s As String) Integer.Parse(s))
        End If
        Return deviceType
    End Function

    ''' <summary>
    ''' The text of a cell; "" for a missing column or an empty cell.
    ''' </summary>
    Public Shared Function GetItem(ByVal aRow As DataRow, ByVal aColumn As String) As String
        ' The column is checked first because IsNull throws for a column the table lacks. DBNull
        ' becomes "", and any other value is turned into text with ToString.
        If Not aRow.Table.Columns.Contains(aColumn) OrElse aRow.IsNull(aColumn) Then
            Return ""
        End If
        Return aRow(aColumn).ToString()
    End Function

End Class

''' <summary>
''' The DTM information: the supported device types, read from XMLData\DTMDataModel.xml.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTDtmInformation

    Private m_RTContext As CRTContext
    ''' <summary>
    ''' Loaded on first use of DataSet and kept for the lifetime of this object.
    ''' </summary>
    Private m_DataSet As DataSet
    Private m_DtmDeviceTypes As CRTDtmInit()

    Public Sub New(ByVal aRTContext As CRTContext)
        m_RTContext = aRTContext
    End Sub

    ''' <summary>
    ''' The tables of XMLData\DTMDataModel.xml, read once.
    ''' </summary>
    Public ReadOnly Property DataSet() As DataSet
        Get
            ' The file is read on first access only. m_DataSet is set after ReadXml returns, so a
            ' read that throws leaves it Nothing and the next access tries again.
            If m_DataSet Is Nothing Then
                Dim tables As New DataSet()
                tables.ReadXml(m_RTContext.XmlHelpers.GetDataFilePath("DTMDataModel.xml"))
                m_DataSet = tables
            End If
            Return m_DataSet
        End Get
    End Property

    ''' <summary>
    ''' Returns the row of the _VERSION table that describes aDeviceType, or Nothing.
    ''' </summary>
    Public Function GetVersionRow(ByVal aDeviceType As CRTDtmInit) As DataRow
        For Each row As DataRow In DataSet.Tables("_VERSION").Rows
            ' The cell text is compared with the integer's ToString, so only plain decimal cells
            ' match: "42" matches ManufacturerId 42, but "042" does not.
            If CRTDtmInit.GetItem(row, "manufacturerId") = aDeviceType.ManufacturerId.ToString() AndAlso _
               CRTDtmInit.GetItem(row, "deviceTypeId") = aDeviceType.DeviceTypeId.ToString() AndAlso _
               CRTDtmInit.GetItem(row, "subDeviceType") = aDeviceType.SubDeviceType AndAlso _
               (aDeviceType.DeviceVersion = "" OrElse CRTDtmInit.GetItem(row, "version") = aDeviceType.DeviceVersion) Then
                Return row
            End If
        Next
        ' On Nothing, CRTDtmFunctions.BuildFunctions returns early and leaves its function list
        ' empty.
        Return Nothing
    End Function

    Public ReadOnly Property DtmDeviceTypes() As CRTDtmInit()
        Get
            ' Built once from _VERSION in table order. If FromVersionRow throws for a row, nothing
            ' is cached and the next access rebuilds the list from the start.
            If m_DtmDeviceTypes Is Nothing Then
                Dim deviceTypes As New List(Of CRTDtmInit)
                For Each row As DataRow In DataSet.Tables("_VERSION").Rows
                    deviceTypes.Add(CRTDtmInit.FromVersionRow(row))
                Next
                m_DtmDeviceTypes = deviceTypes.ToArray()
            End If
            ' The cached array itself is returned, so every caller sees the same CRTDtmInit
            ' instances.
            Return m_DtmDeviceTypes
        End Get
    End Property

    ''' <summary>
    ''' &lt;FDT&gt;&lt;DtmInfo name version/&gt;&lt;DtmDeviceTypes&gt;&lt;DtmDeviceType .../&gt;...&lt;/DtmDeviceTypes&gt;&lt;/FDT&gt;
    ''' </summary>
    Public Function CreateXML(ByVal aRTContext As CRTContext) As String
        ' The DTM's name and version come from the assembly of the DtmInterface object, not from
        ' the data file.
        Dim dtmName As Reflection.AssemblyName = aRTContext.DtmInterface.GetType().Assembly.GetName()
        Return CRTXmlWriter.Write(Sub(w As XmlWriter)
                                      w.WriteStartElement("DtmInfo")
                                      w.WriteAttributeString("name", dtmName.Name)
                                      w.WriteAttributeString("version", dtmName.Version.ToString())
                                      w.WriteEndElement()
                                      w.WriteStartElement("DtmDeviceTypes")
                                      ' One DtmDeviceType element per supported type, in the order
                                      ' of the _VERSION table.
                                      For Each deviceType As CRTDtmInit In DtmDeviceTypes
                                          deviceType.WriteElement(w)
                                      Next
                                      w.WriteEndElement()
                                  End Sub)
    End Function

End Class

''' <summary>
''' Writes FDT documents: a root FDT element with the fdt namespace and the content written by
''' the caller.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTXmlWriter

    ''' <summary>
    ''' The CreateXML methods of this document build their output here; the action writes only the
    ''' content between the root tags. For example, content that writes an empty X element gives
    ''' &lt;FDT xmlns:fdt="..."&gt;&lt;X /&gt;&lt;/FDT&gt;.
    ''' </summary>
    Public Shared Function Write(ByVal aContent As Action(Of XmlWriter)) As String
        Dim sb As New Text.StringBuilder()
        ' No XML declaration is written, so the string starts directly with the FDT element.
        Using w As XmlWriter = XmlWriter.Create(sb, New XmlWriterSettings With {.OmitXmlDeclaration = True})
            w.WriteStartElement("FDT")
            ' Declares the fdt prefix once on the root, so content can write fdt-qualified items,
            ' such as the fdt:name attributes in CRTDtmFunctions, without repeating the
            ' declaration.
            w.WriteAttributeString("xmlns", "fdt", Nothing, CRTXmlHelpers.FDT_NAMESPACE)
            aContent(w)
            w.WriteEndElement()
        End Using
        Return sb.ToString()
    End Function

End Class

''' <summary>
''' The FDT version that the frame reports in its frame information.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTFdtVersionInfo

    ''' <summary>
    ''' An FDT version major.minor.release.build.
    ''' </summary>
    Public Class FdtVersion
        ''' <summary>
        ''' Wraps System.Version, so ordering and equality follow its component rules.
        ''' </summary>
        Private m_Version As Version

        Public Sub New(ByVal aVersion As String)
            Parse(aVersion)
        End Sub

        Public Sub Parse(ByVal aVersion As String)
            ' New Version throws for text that is not two to four numeric parts separated by dots.
            m_Version = New Version(aVersion)
        End Sub

        ''' <summary>
        ''' True when this version is aVersion or later.
        ''' </summary>
        Public Function Includes(ByVal aVersion As FdtVersion) As Boolean
            Return m_Version >= aVersion.m_Version
        End Function

        Public Overloads Function Equals(ByVal aVersion As String) As Boolean
            Return m_Version = New Version(aVersion)
        End Function

        Public Overrides Function ToString() As String
            Return m_Version.ToString()
        End Function
    End Class

    Public Shared ReadOnly DefaultFdtVersion As New FdtVersion("1.2.0.0")
    Public Shared ReadOnly FdtVersion121 As New FdtVersion("1.2.1.0")

    Private m_FrameFdtVersion As FdtVersion = New FdtVersion("1.2.0.0")

    Public ReadOnly Property FrameFdtVersion() As FdtVersion
        Get
            Return m_FrameFdtVersion
        End Get
    End Property

    ''' <summary>
    ''' Reads &lt;FDT&gt;&lt;FDTVersion major minor release build/&gt;&lt;/FDT&gt;.
    ''' </summary>
    Public Function ReadXML(ByVal aXml As String, ByVal aRTContext As CRTContext) As Boolean
        With aRTContext.XmlHelpers
            Return .ReadElement(aXml, "//FDTVersion", True, aRTContext, GetType(CRTFdtVersionInfo), _
                                Sub(node As XmlNode) m_FrameFdtVersion = New FdtVersion(String.Join(".", .ReadAttribute("major", node, Nothing, True), .ReadAttribute("minor", node, Nothing, True), _
                                                                                                    .ReadAttribute("release", node, Nothing, True), .ReadAttribute("build", node, Nothing, True))))
        End With
    End Function

End Class

''' <summary>
''' The FDT 1.2.1 state change document sent to the frame.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTDtmStateChange

    ''' <summary>
    ''' Both states are written through StateName, so the document carries FDT names, not enum
    ''' names.
    ''' </summary>
    Public CurrentState As CRTDtmInterface.RTDtmFdtState
    Public PreviousState As CRTDtmInterface.RTDtmFdtState
    ''' <summary>
    ''' Optional; Nothing leaves the CommunicationError element out.
    ''' </summary>
    Public CommErrorInfo As Comm.CRTCommPacket.RTFdtCommErrorInfo

    Public Function CreateXML(ByVal aRTContext As CRTContext) As String
        Return CRTXmlWriter.Write(Sub(w As XmlWriter)
                                      w.WriteStartElement("StateChange")
                                      w.WriteAttributeString("currentState", StateName(CurrentState))
                                      w.WriteAttributeString("previousState", StateName(PreviousState))
                                      If CommErrorInfo IsNot Nothing Then
                                          ' Written with the fdt prefix and namespace, which match
                                          ' the declaration that CRTXmlWriter puts on the root.
                                          w.WriteStartElement("fdt", "CommunicationError", CRTXmlHelpers.FDT_NAMESPACE)
                                          w.WriteAttributeString("communicationError", CommErrorInfo.CommunicationError)
                                          w.WriteAttributeString("description", CommErrorInfo.Description)
                                          w.WriteEndElement()
                                      End If
                                      w.WriteEndElement()
                                  End Sub)
    End Function

    ''' <summary>
    ''' The FDT name of a state: dfsGoingOnline gives "goingOnline".
    ''' </summary>
    Private Shared Function StateName(ByVal aState As CRTDtmInterface.RTDtmFdtState) As String
        ' Drops the first three characters of the enum name and lowers the next one, so
        ' dfsGoingOnline gives "goingOnline". Every state name needs at least four characters for
        ' this to work.
        Dim name As String = aState.ToString().Substring(3)
        Return Char.ToLowerInvariant(name(0)) & name.Substring(1)
    End Function

End Class

''' <summary>
''' The operation phase passed to IDtm.GetFunctions.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTOperationPhase

    ''' <summary>
    ''' fpdAll is the first member, value 0, and is also the initial value of m_OperationPhase.
    ''' </summary>
    Public Enum RTDtmOperationPhase
        fpdAll
        fpdEngineering
        fpdCommissioning
        fpdMaintenance
        ''' <summary>Every function object, whatever its status.</summary>
        fpdFunctionObject
    End Enum

    Private m_OperationPhase As RTDtmOperationPhase = RTDtmOperationPhase.fpdAll

    Public ReadOnly Property OperationPhase() As RTDtmOperationPhase
        Get
            Return m_OperationPhase
        End Get
    End Property

    ''' <summary>
    ''' Reads &lt;FDT&gt;&lt;OperationPhase phase="engineering"/&gt;&lt;/FDT&gt;; a document without
    ''' the element means all phases.
    ''' </summary>
    Public Function ReadXML(ByVal aXml As String, ByVal aRTContext As CRTContext) As Boolean
        ' The lambda accepts a node of Nothing and then keeps fpdAll, which is how a document
        ' without OperationPhase means all phases.
        Return aRTContext.XmlHelpers.ReadElement(aXml, "//OperationPhase", False, aRTContext, GetType(CRTOperationPhase), _
                                                 Sub(node As XmlNode)
                                                     ' Reset first, so reading a document without the
                                                     ' element does not keep the phase from an earlier
                                                     ' read.
                                                     m_OperationPhase = RTDtmOperationPhase.fpdAll
                                                     If node IsNot Nothing Then
                                                         ' The phase text gets the fpd prefix and is parsed
                                                         ' ignoring case: "engineering" gives fpdEngineering,
                                                         ' and "functionObject" gives fpdFunctionObject. An
                                                         ' unknown phase makes Enum.Parse throw.
                                                         m_OperationPhase = CType([Enum].Parse(GetType(RTDtmOperationPhase), "fpd" & aRTContext.XmlHelpers.ReadAttribute("phase", node, Nothing, True), True), RTDtmOperationPhase)
                                                     End If
                                                 End Sub)
    End Function

End Class

''' <summary>
''' The label that the frame gives the DTM's user interface (IDtm2.SetSystemGuiLabel).
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTSystemGuiLabel
    Inherits CRTAttributeDocument

    ''' <summary>
    ''' Reads &lt;FDT&gt;&lt;SystemGuiLabel label="..."/&gt;&lt;/FDT&gt;.
    ''' </summary>
    Public Sub New()
        ' The base class reads the label attribute of the SystemGuiLabel element into m_strValue,
        ' which SystemGuiLabel returns; the value stays "" until a read finds the element.
        MyBase.New("SystemGuiLabel", "label")
    End Sub

    Public ReadOnly Property SystemGuiLabel() As String
        Get
            Return m_strValue
        End Get
    End Property

End Class

''' <summary>
''' The identification information of a device type (IDtmInformation2).
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTDtmDeviceTypeIdent

    ''' <summary>
    ''' The request of the frame: the device type asked for.
    ''' </summary>
    Public Class CRTTypeRequest
        ''' <summary>
        ''' A new, empty device type that ReadXML fills from the frame's request.
        ''' </summary>
        Public DtmDeviceType As New CRTDtmInit()

        Public Function ReadXML(ByVal aXml As String, ByVal aRTContext As CRTContext) As Boolean
            Return DtmDeviceType.ReadXML(aXml, aRTContext)
        End Function
    End Class

    ''' <summary>
    ''' The requested device type. CreateXML matches it against the supported ones by ids, sub type
    ''' and, when set, version.
    ''' </summary>
    Public DtmDeviceType As CRTDtmInit
    Public ProtocolId As String

    ''' <summary>
    ''' &lt;FDT&gt;&lt;DeviceIdentification protocolId&gt;&lt;DtmDeviceType .../&gt;&lt;/DeviceIdentification&gt;&lt;/FDT&gt;
    ''' for the supported device type that matches the request; throws for an unknown one.
    ''' </summary>
    Public Function CreateXML(ByVal aRTContext As CRTContext) As String
        ' The element written is the matched supported entry, with its name, vendor and bus
        ' categories from the table, not the request itself.
        Dim deviceType As CRTDtmInit = DtmDeviceType.GetMatchingDeviceInformation(aRTContext)
        If deviceType Is Nothing Then
            ' The dictionary message receives the manufacturer id, device type id and sub device
            ' type as its placeholders 0, 1 and 2.
            Throw New ArgumentException(String.Format(aRTContext.GetRuntimeDictionaryMessage("devtype_x_y_z_not_supported"), DtmDeviceType.ManufacturerId, DtmDeviceType.DeviceTypeId, DtmDeviceType.SubDeviceType))
        End If
        Return CRTXmlWriter.Write(Sub(w As XmlWriter)
                                      w.WriteStartElement("DeviceIdentification")
                                      ' ProtocolId is written exactly as set by the caller; this
                                      ' class does not check it.
                                      w.WriteAttributeString("protocolId", ProtocolId)
                                      deviceType.WriteElement(w)
                                      w.WriteEndElement()
                                  End Sub)
    End Function

End Class
