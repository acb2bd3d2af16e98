Namespace GUI.Controls
    ''' <summary>
    ''' A control whose texts the translator sets: RunTranslation calls SetLanguage of every
    ''' registered control.
    ''' </summary>
    Public Interface IJaldetoCtrl
        Sub SetLanguage(ByVal a_translator As CJaldetoPrivateGUITranslator)
        Property TranslatorKey() As String
    End Interface
End Namespace
