Imports System.IO
Imports Xunit
Imports JALDETO.GUI
Imports JALDETO.GUI.Controls

Public Class TranslatorTests

    <Fact>
    Public Sub TakesTheLanguageElseEnglishAndSetsTheRegisteredControls()
        ' A unique folder keeps each run's dictionary separate; it is deleted at the end.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(folder, "XMLData"))
        ' A has English and German entries, B has French and English, and C has no entry.
        File.WriteAllText(Path.Combine(folder, "XMLData", "Test.xml"),
            "<Dictionary><Entry key=""A"" lang=""en"">A en</Entry><Entry key=""A"" lang=""de"">A de</Entry>" &
            "<Entry key=""B"" lang=""fr"">B fr</Entry><Entry key=""B"" lang=""en"">B en</Entry></Dictionary>")
        Dim translator As New CJaldetoPrivateGUITranslator(New TestEnvironment With {.AppPath = folder}, "Test", False)
        Dim label As New CJaldetoLabel With {.TranslatorKey = "A"}
        ' A registered control gets its caption set each time RunTranslation runs.
        translator.RegisterCtrl(label)

        ' In German, A is found, B falls back to English, and C, found in no language, returns its
        ' key.
        translator.RunTranslation("de")
        Assert.Equal("A de", label.Caption)
        Assert.Equal("B en", translator.GetEntry("B"))
        Assert.Equal("C", translator.GetEntry("C"))

        ' Running English again replaces the label's German caption.
        translator.RunTranslation("en")
        Assert.Equal("A en", label.Caption)
        Directory.Delete(folder, True)
    End Sub
End Class
