Option Strict On
Imports System
Imports Jigfdt.fdt100
Imports Jigfdt.fdt130
Imports Jigfdt.fdt120

<System.Runtime.InteropServices.ComVisibleAttribute(False)> _
Public Class CRTDictResolver

    Public Shared Function ResolveDictionaryReferences(RTContext As CRTContext, ByRef aStr As String, aCategory As String) As Boolean
        Dim l_foundErrors As Boolean
        Dim l_IndexI As Integer
        ' Starts as an empty array, so the loop below runs zero times when no unknown keys come
        ' back.
        Dim l_unknownKeys(-1) As String
        Dim l_format As String


        ' Despite its name, True means every reference resolved; any unknown key sets it to False.
        l_foundErrors = True
        'der Rest ist = fertig?
        RTContext.XmlHelpers.TranslateFormTags(RTContext.Translator, aStr, aCategory, "", l_unknownKeys)
        'Da es keine Übersetzungen gibt - wir haben sie ja vorher gecached - hier nicht prüfen

        'Übersetzte jetzt exakt in beschriftungen checken
        For l_IndexI = 0 To l_unknownKeys.GetUpperBound(0)
            l_format = RTContext.GetRuntimeDictionaryMessage("x_not_found_in_dict")
            RTContext.LogErrorMessage(GetType(CRTDictResolver).Name & ": " & String.Format(l_format, l_unknownKeys(l_IndexI)))
            l_foundErrors = False
        Next


        Return l_foundErrors
    End Function

End Class
