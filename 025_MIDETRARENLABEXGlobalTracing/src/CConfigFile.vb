Option Strict On

Imports System.Xml

Namespace Global.MIDETRA.DTM.Global.Tracing

''' <summary>
''' Klasse zum Kapseln eines XML-Konfigurationsdokumentes.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CConfigFile

    ''' <summary>
    ''' XML-Objekt, das die gesamten Einstellungen aus 
    ''' der Konfigurationsdatei enthält
    ''' </summary>
    Protected m_Settings As XmlElement

    ''' <summary>
    ''' Erzeugt das Konfigurationsdokument.
    ''' </summary>
    ''' <param name="aFileName">Pfad der Konfigurationsdatei (falls angegeben)</param>
    Public Sub New(Optional ByVal aFileName As String = Nothing)
        ' Without a file name nothing is read, and every lookup returns its default until
        ' LoadConfiguration is called.
        If Not (aFileName Is Nothing) Then
            LoadConfiguration(aFileName)
        End If
    End Sub

    ''' <summary>
    ''' Lädt die Konfiguration aus der angegebenen XML-Datei.
    ''' </summary>
    Public Sub LoadConfiguration(ByVal aFileName As String)
        Dim oDoc As New XmlDocument
        oDoc.Load(aFileName)
        ' This is assigned only after Load succeeds, so a failed load leaves the previously
        ' loaded settings in place.
        m_Settings = oDoc.DocumentElement
    End Sub

    ''' <summary>
    ''' Liefert die Definition des Abschnittes mit dem angegebenen Namen.
    ''' </summary>
    Public Function GetSection(ByVal aSectionName As String, Optional ByVal aParentSection As XmlElement = Nothing) As XmlElement
        ' With no parent given, the search starts at the document root. Before any
        ' configuration is loaded this is Nothing, so the result is Nothing.
        If (aParentSection Is Nothing) Then aParentSection = m_Settings
        If (Not aParentSection Is Nothing) Then
            ' Only direct child section elements of the parent match, and the first match is
            ' returned. The name is placed inside double quotes in the XPath expression.
            GetSection = DirectCast(aParentSection.SelectSingleNode("section[@name = """ & aSectionName & """]"), XmlElement)
        Else
            GetSection = Nothing
        End If
    End Function

    ''' <summary>
    ''' Liefert den Wert des Attributs 'Value' des Eintrags mit dem angegebenen Namen.
    ''' </summary>
    Public Function GetValue(ByVal aSection As XmlElement, ByVal aEntryName As String, _
                             Optional ByVal aDefaultValue As String = Nothing) As String
        Try
            If (aSection Is Nothing) Then Return aDefaultValue
            ' A missing entry and an entry without a value attribute both give the default. An
            ' empty value attribute returns an empty string, not the default.
            Dim oValueAttribute As XmlNode = aSection.SelectSingleNode("entry[@name = """ & aEntryName & """]/@value")
            If (oValueAttribute Is Nothing) Then
                Return aDefaultValue
            Else
                Return oValueAttribute.Value
            End If
        Catch
            Return aDefaultValue
        End Try
    End Function

    ''' <summary>
    ''' Liefert den Wert eines Eintrags aus einer Datei.
    ''' </summary>
    Public Function GetValue(ByVal aSectionName As String, ByVal aEntryName As String, _
                             Optional ByVal aDefaultValue As String = Nothing, Optional ByVal aParentSection As XmlElement = Nothing) As String
        Try
            ' No loaded configuration, a missing section and a missing entry all end in the
            ' default value.
            Return GetValue(GetSection(aSectionName, aParentSection), aEntryName, aDefaultValue)
        Catch
            Return aDefaultValue
        End Try
    End Function

    ''' <summary>
    ''' Liefert die Liste unterhalb der angegebenen Stelle enthaltener Abschnitte.
    ''' </summary>
    ''' <param name="abRecurse">Abstieg in Unterhierarchie</param>
    Public Shared Function GetSections(ByVal aParentSection As XmlElement, Optional ByVal abRecurse As Boolean = False) As XmlNodeList
        ' Nothing is returned for a Nothing parent or on an exception, so callers must tell
        ' that apart from an empty list.
        GetSections = Nothing
        Try
            If Not (aParentSection Is Nothing) Then
                If (abRecurse) Then
                    ' Liefert sämtliche section-Unterstrukturen, unabhängig von der Tiefe
                    GetSections = aParentSection.SelectNodes(".//section")
                Else
                    GetSections = aParentSection.SelectNodes("section")
                End If
            End If
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Liefert die Liste der innerhalb eines Abschnittes enthaltenen Einträge.
    ''' </summary>
    ''' <param name="aSection">Abschnittsdefinition</param>
    Public Shared Function GetEntries(ByVal aSection As XmlElement) As XmlNodeList
        GetEntries = Nothing
        Try
            If Not (aSection Is Nothing) Then
                GetEntries = aSection.SelectNodes("entry")
            End If
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Liefert den Wert der in der angegebenen Definition enthaltenen Konfigurationseinstellung.
    ''' </summary>
    Public Shared Function GetValue(ByVal aEntry As XmlElement) As String
        ' GetAttribute returns an empty string for a missing attribute, and no default applies
        ' here. Unlike the instance overloads, a Nothing entry throws.
        GetValue = aEntry.GetAttribute("value")
    End Function

    ''' <summary>
    ''' Liefert den Namen der in der angegebenen Definition enthaltenen Abschnittseinstellung.
    ''' </summary>
    Public Shared Function GetName(ByVal aEntry As XmlElement) As String
        GetName = aEntry.GetAttribute("name")
    End Function

    ''' <summary>
    ''' XML-Objekt, das den Zugriff auf die Konfiguration erlaubt.
    ''' </summary>
    ReadOnly Property Settings() As XmlElement
        Get
            Return m_Settings
        End Get
    End Property

End Class 'CConfigFile
End Namespace
