Imports System.IO
Imports System.Xml
Imports MIDETRA.DTM.PrivateFunctions
Imports JALDETO.GUI.Controls

Namespace GUI
    ''' <summary>
    ''' Texts of a private function in the language of the DTM. A dictionary is the file
    ''' XMLData\&lt;name&gt;.xml in the DTM's folder (IAppEnvironment.AppPath), of the form
    ''' &lt;Dictionary&gt;&lt;Entry key="..." lang="en"&gt;text&lt;/Entry&gt;...&lt;/Dictionary&gt;. An entry is
    ''' taken in the language asked for, else in English, else in any language; a key that no
    ''' dictionary holds reads as the key itself. DtmLib's own texts are in DtmLibDictionary.
    ''' </summary>
    Public Class CJaldetoPrivateGUITranslator

        Public Const DTMLIB_DICTIONARY As String = "DtmLibDictionary"
        Private Const FALLBACK_LANGUAGE As String = "en"

        Private m_Env As IAppEnvironment
        Private m_DictionaryFiles As New List(Of String)
        Private m_Controls As New List(Of IJaldetoCtrl)
        Private m_Entries As New Dictionary(Of String, String)
        Private m_Language As String = Nothing

        ''' <summary>
        ''' A translator with DtmLib's own dictionary.
        ''' </summary>
        Public Sub New(ByVal a_env As IAppEnvironment)
            Me.New(a_env, DTMLIB_DICTIONARY, False)
        End Sub

        ''' <summary>
        ''' A translator with the given dictionary, and DtmLib's own too when a_AddDtmLibDictionary
        ''' is set.
        ''' </summary>
        Public Sub New(ByVal a_env As IAppEnvironment, ByVal a_DictionaryName As String, ByVal a_AddDtmLibDictionary As Boolean)
            m_Env = a_env
            AddDictionaryFile(a_DictionaryName)
            If a_AddDtmLibDictionary Then AddDictionaryFile(DTMLIB_DICTIONARY)
        End Sub

        ''' <summary>
        ''' Adds a dictionary; its entries are read by the next RunTranslation. An entry of a later
        ''' dictionary wins over one of the same key in an earlier one.
        ''' </summary>
        Public Sub AddDictionaryFile(ByVal a_DictionaryName As String)
            If Not m_DictionaryFiles.Contains(a_DictionaryName) Then
                m_DictionaryFiles.Add(a_DictionaryName)
                m_Language = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Registers a control whose texts RunTranslation sets.
        ''' </summary>
        Public Sub RegisterCtrl(ByVal a_Ctrl As IJaldetoCtrl)
            If Not m_Controls.Contains(a_Ctrl) Then m_Controls.Add(a_Ctrl)
        End Sub

        ''' <summary>
        ''' Reads the dictionaries in the language (unless they are read in it already) and sets
        ''' the texts of the registered controls.
        ''' </summary>
        Public Sub RunTranslation(ByVal a_Language As String)
            If a_Language <> m_Language Then
                m_Entries.Clear()
                For Each name As String In m_DictionaryFiles
                    ReadDictionary(Path.Combine(Path.Combine(m_Env.AppPath, "XMLData"), name & ".xml"), a_Language)
                Next
                m_Language = a_Language
            End If
            For Each ctrl As IJaldetoCtrl In m_Controls
                ctrl.SetLanguage(Me)
            Next
        End Sub

        Public Function GetEntry(ByVal a_Key As String) As String
            Dim text As String = Nothing
            If m_Entries.TryGetValue(a_Key, text) Then Return text
            Return a_Key
        End Function

        Private Sub ReadDictionary(ByVal a_FileName As String, ByVal a_Language As String)
            If Not File.Exists(a_FileName) Then Return
            Dim doc As New XmlDocument()
            doc.Load(a_FileName)
            Dim texts As New Dictionary(Of String, String)
            Dim ranks As New Dictionary(Of String, Integer)
            For Each entry As XmlElement In doc.DocumentElement.SelectNodes("Entry")
                Dim key As String = entry.GetAttribute("key")
                Dim lang As String = entry.GetAttribute("lang")
                Dim rank As Integer = 2
                If lang = a_Language Then
                    rank = 0
                ElseIf lang = FALLBACK_LANGUAGE Then
                    rank = 1
                End If
                If Not ranks.ContainsKey(key) OrElse rank < ranks(key) Then
                    ranks(key) = rank
                    texts(key) = entry.InnerText
                End If
            Next
            For Each key As String In texts.Keys
                m_Entries(key) = texts(key)
            Next
        End Sub
    End Class
End Namespace
