Option Strict On
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml

''' <summary>
''' XML services of the runtime: FDT documents, the XML forms (templates with {tag} places,
''' shipped as embedded resources named *XMLForms.xml) and dictionary references $(key).
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTXmlHelpers

    Public Const FDT_NAMESPACE As String = "x-schema:FDTDataTypesSchema.xml"

    ''' <summary>
    ''' A namespace manager that knows the fdt prefix.
    ''' </summary>
    Public Class FdtNamespaceManager
        Inherits XmlNamespaceManager

        Public Sub New(ByVal aNameTable As XmlNameTable)
            MyBase.New(aNameTable)
            AddNamespace("fdt", FDT_NAMESPACE)
        End Sub
    End Class

    Private Shared m_Forms As Dictionary(Of String, String)
    Private Shared ReadOnly m_FormTagPattern As New Regex("\$\(([^)]+)\)")

    Private m_strAppPath As String = ""
    Private m_PreferredSchemaSubDirectories As String() = New String() {}

    ''' <summary>
    ''' The installation folder of the DTM, ending with a separator.
    ''' </summary>
    Public Property AppPath() As String
        Get
            Return m_strAppPath
        End Get
        Set(ByVal value As String)
            m_strAppPath = value
            If Not m_strAppPath.EndsWith(Path.DirectorySeparatorChar.ToString()) AndAlso Not m_strAppPath.EndsWith("\") Then
                m_strAppPath &= Path.DirectorySeparatorChar
            End If
        End Set
    End Property

    ''' <summary>
    ''' The bus category folders whose schemas the frame prefers (FDT 1.2.1).
    ''' </summary>
    Public Property PreferredSchemaSubDirectories() As String()
        Get
            Return m_PreferredSchemaSubDirectories
        End Get
        Set(ByVal value As String())
            m_PreferredSchemaSubDirectories = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the full path of a file in the XMLData folder of the DTM.
    ''' </summary>
    Public Function GetDataFilePath(ByVal aFileName As String) As String
        Return Path.Combine(Path.Combine(m_strAppPath, "XMLData"), aFileName)
    End Function

#Region "Documents"

    Public Function CreateDocFromXML(ByVal aXml As String, ByVal abPreserveWhitespace As Boolean) As XmlDocument
        Dim doc As New XmlDocument()
        doc.PreserveWhitespace = abPreserveWhitespace
        doc.LoadXml(aXml)
        Return doc
    End Function

    Public Function GetFdtNamespaceManager(ByVal aDoc As XmlDocument) As FdtNamespaceManager
        Return New FdtNamespaceManager(aDoc.NameTable)
    End Function

    ''' <summary>
    ''' Selects one node; with abRequired a missing node throws.
    ''' </summary>
    Public Function SelectSingleNode(ByVal aNode As XmlNode, ByVal aXPath As String, ByVal aNsMngr As XmlNamespaceManager, ByVal abRequired As Boolean) As XmlNode
        Dim result As XmlNode
        If aNsMngr Is Nothing Then
            result = aNode.SelectSingleNode(aXPath)
        Else
            result = aNode.SelectSingleNode(aXPath, aNsMngr)
        End If
        If result Is Nothing AndAlso abRequired Then
            Throw New XmlException(String.Format("Element '{0}' not found", aXPath))
        End If
        Return result
    End Function

    Public Function SelectNodes(ByVal aNode As XmlNode, ByVal aXPath As String, ByVal abRequired As Boolean, ByVal aNsMngr As XmlNamespaceManager) As XmlNodeList
        Dim result As XmlNodeList
        If aNsMngr Is Nothing Then
            result = aNode.SelectNodes(aXPath)
        Else
            result = aNode.SelectNodes(aXPath, aNsMngr)
        End If
        If result.Count = 0 AndAlso abRequired Then
            Throw New XmlException(String.Format("Element '{0}' not found", aXPath))
        End If
        Return result
    End Function

    ''' <summary>
    ''' Reads an attribute by its name as written (e.g. "fdt:systemTag"). A missing optional
    ''' attribute gives Nothing; a missing required one throws.
    ''' </summary>
    Public Function ReadAttribute(ByVal aName As String, ByVal aNode As XmlNode, ByVal aNsMngr As XmlNamespaceManager, ByVal abRequired As Boolean) As String
        Dim attribute As XmlNode = Nothing
        If aNode IsNot Nothing AndAlso aNode.Attributes IsNot Nothing Then
            attribute = aNode.Attributes.GetNamedItem(aName)
        End If
        If attribute Is Nothing Then
            If abRequired Then
                Throw New XmlException(String.Format("Attribute '{0}' not found", aName))
            End If
            Return Nothing
        End If
        Return attribute.Value
    End Function

    ''' <summary>
    ''' Reads the element aXPath of the FDT document aXml with aRead (Nothing for a missing
    ''' optional element). A document that cannot be read is logged under aReader's name and
    ''' gives False.
    ''' </summary>
    Public Function ReadElement(ByVal aXml As String, ByVal aXPath As String, ByVal abRequired As Boolean, ByVal aRTContext As CRTContext, ByVal aReader As Type, ByVal aRead As Action(Of XmlNode)) As Boolean
        Try
            aRead(SelectSingleNode(CreateDocFromXML(aXml, False).DocumentElement, aXPath, Nothing, abRequired))
            Return True
        Catch ex As Exception
            aRTContext.LogErrorMessage(aReader.Name & ": " & aRTContext.GetRuntimeDictionaryMessage("xml_read_error") & " " & ex.Message)
            Return False
        End Try
    End Function

#End Region

#Region "XML forms"

    ''' <summary>
    ''' Returns the XML form aFormName. With a translator its dictionary references are
    ''' translated. A missing form throws when abRequired, otherwise gives "".
    ''' </summary>
    Public Function GetInstanceXMLForm(ByVal aFormName As String, ByVal abRequired As Boolean, ByVal aTranslator As CRTTranslator) As String
        Dim form As String = Nothing
        If Not Forms.TryGetValue(aFormName, form) Then
            If abRequired Then
                Throw New KeyNotFoundException(String.Format("XML form '{0}' not found", aFormName))
            End If
            Return ""
        End If
        If aTranslator IsNot Nothing Then
            Dim unknownKeys As String() = Nothing
            TranslateFormTags(aTranslator, form, aFormName, "", unknownKeys)
        End If
        Return form
    End Function

    ''' <summary>
    ''' Replaces the place {aTag} by the value: a byte array as hex string, other values as
    ''' invariant text (XML escaped when abEscape).
    ''' </summary>
    Public Sub ReplaceXMLFormTag(ByRef aXml As String, ByVal aTag As String, ByVal aValue As Object, ByVal abEscape As Boolean)
        Dim text As String
        If TypeOf aValue Is Byte() Then
            text = CRTConvStr.ByteArrayToHexStr(DirectCast(aValue, Byte()), False)
        ElseIf aValue Is Nothing Then
            text = ""
        Else
            text = Convert.ToString(aValue, Globalization.CultureInfo.InvariantCulture)
        End If
        If abEscape Then
            text = System.Security.SecurityElement.Escape(text)
        End If
        aXml = aXml.Replace("{" & aTag & "}", text)
    End Sub

    ''' <summary>
    ''' Sets the value of the attribute aAttributeName in the form; an empty value removes it.
    ''' </summary>
    Public Sub ProcessXMLFormTagAttribute(ByRef aXml As String, ByVal aAttributeName As String, ByVal aValue As String)
        Dim pattern As New Regex("\s" & Regex.Escape(aAttributeName) & "=""[^""]*""")
        If String.IsNullOrEmpty(aValue) Then
            aXml = pattern.Replace(aXml, "")
        Else
            aXml = pattern.Replace(aXml, " " & aAttributeName & "=""" & System.Security.SecurityElement.Escape(aValue) & """")
        End If
    End Sub

    ''' <summary>
    ''' Removes the empty element that holds the place {aTag}; aLength gets the number of
    ''' characters removed.
    ''' </summary>
    Public Sub ExtractXMLFormTaggedElement(ByRef aXml As String, ByVal aTag As String, ByRef aLength As Integer)
        Dim match As Match = New Regex("<[^<>]*\{" & Regex.Escape(aTag) & "\}[^<>]*/>").Match(aXml)
        aLength = 0
        If match.Success Then
            aLength = match.Length
            aXml = aXml.Remove(match.Index, match.Length)
        End If
    End Sub

    ''' <summary>
    ''' Replaces every dictionary reference $(key) by its text in aCategory and language aLanguage
    ''' ("" for the current language). Keys without text stay and are returned in aUnknownKeys.
    ''' </summary>
    Public Sub TranslateFormTags(ByVal aTranslator As CRTTranslator, ByRef aStr As String, ByVal aCategory As String, ByVal aLanguage As String, ByRef aUnknownKeys As String())
        Dim unknown As New List(Of String)
        aStr = m_FormTagPattern.Replace(aStr, Function(m As Match) As String
                                                    Dim text As String = aTranslator.GetText(m.Groups(1).Value, aCategory, aLanguage)
                                                    If text Is Nothing Then
                                                        unknown.Add(m.Groups(1).Value)
                                                        Return m.Value
                                                    End If
                                                    Return text
                                                End Function)
        aUnknownKeys = unknown.ToArray()
    End Sub

    ''' <summary>
    ''' The forms of every loaded assembly, read once.
    ''' </summary>
    Private Shared ReadOnly Property Forms() As Dictionary(Of String, String)
        Get
            SyncLock GetType(CRTXmlHelpers)
                If m_Forms Is Nothing Then
                    m_Forms = New Dictionary(Of String, String)
                    For Each asm As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()
                        If asm.IsDynamic Then Continue For
                        For Each resourceName As String In asm.GetManifestResourceNames()
                            If resourceName.EndsWith("XMLForms.xml") Then
                                Dim doc As New XmlDocument()
                                doc.Load(asm.GetManifestResourceStream(resourceName))
                                For Each form As XmlElement In doc.DocumentElement.SelectNodes("Form")
                                    m_Forms(form.GetAttribute("name")) = form.InnerXml
                                Next
                            End If
                        Next
                    Next
                End If
                Return m_Forms
            End SyncLock
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Conversions between byte arrays and hex strings.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTConvStr

    ''' <summary>
    ''' Reads a hex string ("0A1B" or, with abSeparated, "0A 1B" / "0A,1B").
    ''' </summary>
    Public Shared Function HexStrToByteArray(ByVal aHexStr As String, ByVal abSeparated As Boolean) As Byte()
        Dim digits As String = aHexStr
        If abSeparated Then
            digits = Regex.Replace(aHexStr, "[\s,;]", "")
        End If
        If digits.Length Mod 2 <> 0 Then
            Throw New FormatException(String.Format("Invalid hex string '{0}'", aHexStr))
        End If
        Dim bytes(digits.Length \ 2 - 1) As Byte
        For i As Integer = 0 To bytes.Length - 1
            bytes(i) = Convert.ToByte(digits.Substring(2 * i, 2), 16)
        Next
        Return bytes
    End Function

    Public Shared Function ByteArrayToHexStr(ByVal aBytes As Byte(), ByVal abSeparated As Boolean) As String
        Dim sb As New StringBuilder()
        For Each b As Byte In aBytes
            If abSeparated AndAlso sb.Length > 0 Then sb.Append(" ")
            sb.Append(b.ToString("X2"))
        Next
        Return sb.ToString()
    End Function

End Class

''' <summary>
''' The data bytes of a communication packet.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTByteStream

    Private m_Bytes As Byte() = New Byte() {}

    Public Property Bytes() As Byte()
        Get
            Return m_Bytes
        End Get
        Set(ByVal value As Byte())
            m_Bytes = value
        End Set
    End Property

End Class

''' <summary>
''' Texts of the dictionaries: the runtime's own messages (embedded RTDictionary.xml) and the
''' DTM's dictionaries in XMLData\&lt;category&gt;.xml, each of the form
''' &lt;Dictionary&gt;&lt;Entry key="..." lang="en"&gt;text&lt;/Entry&gt;...&lt;/Dictionary&gt;.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CRTTranslator

    Public Const RUNTIME_CATEGORY As String = "RTDictionary"

    Private m_RTContext As CRTContext
    Private m_Dictionaries As New Dictionary(Of String, XmlDocument)

    Public Sub New(ByVal aRTContext As CRTContext)
        m_RTContext = aRTContext
    End Sub

    Public Function GetText(ByVal aKey As String, ByVal aCategory As String) As String
        Return GetText(aKey, aCategory, "")
    End Function

    ''' <summary>
    ''' Returns the text of aKey in the language aLanguage (two letters; "" for the current
    ''' language), else in English, else in any language; Nothing for an unknown key.
    ''' </summary>
    Public Function GetText(ByVal aKey As String, ByVal aCategory As String, ByVal aLanguage As String) As String
        Dim dictionary As XmlDocument = GetDictionary(aCategory)
        If dictionary Is Nothing Then Return Nothing
        If aLanguage = "" Then
            aLanguage = New Globalization.CultureInfo(m_RTContext.CurrentLanguageId).TwoLetterISOLanguageName
        End If
        Dim entries As New List(Of XmlElement)
        For Each entry As XmlElement In dictionary.DocumentElement.SelectNodes("Entry")
            If entry.GetAttribute("key") = aKey Then entries.Add(entry)
        Next
        For Each language As String In New String() {aLanguage, "en"}
            For Each entry As XmlElement In entries
                If entry.GetAttribute("lang") = language Then Return entry.InnerText
            Next
        Next
        If entries.Count > 0 Then Return entries(0).InnerText
        Return Nothing
    End Function

    Private Function GetDictionary(ByVal aCategory As String) As XmlDocument
        SyncLock m_Dictionaries
            Dim doc As XmlDocument = Nothing
            If Not m_Dictionaries.TryGetValue(aCategory, doc) Then
                If aCategory = RUNTIME_CATEGORY Then
                    doc = New XmlDocument()
                    doc.Load(GetType(CRTTranslator).Assembly.GetManifestResourceStream("RTDictionary.xml"))
                Else
                    Dim fileName As String = m_RTContext.XmlHelpers.GetDataFilePath(aCategory & ".xml")
                    If File.Exists(fileName) Then
                        doc = New XmlDocument()
                        doc.Load(fileName)
                    End If
                End If
                m_Dictionaries(aCategory) = doc
            End If
            Return doc
        End SyncLock
    End Function

End Class
