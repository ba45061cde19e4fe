''' <summary>
''' Reads a language XML into cLanguage and checks lookup order. CercaVoce looks in the section
''' chosen by SetSection, then in Generali, then returns the default it is given. SetSection on an
''' unknown component returns False, and lookups then come from Generali. A file without a language
''' root makes ReadLangFromXml return False and fills ExMessage.
''' </summary>
Public Class LanguageTests

    <Fact>
    Public Sub CercaVoce_SectionThenGenerali_ThenDefault()
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, "<language name=""English"" culture=""en-GB"">" &
            "<Component name=""Generali""><Item name=""bOk"" text=""OK""/><Item name=""Titolo"" text=""General title""/></Component>" &
            "<Component name=""fProva""><Item name=""Titolo"" text=""Test window""/></Component></language>")
        Dim lang As New cLanguage
        Assert.True(lang.ReadLangFromXml(file))
        Assert.Equal("en-GB", lang.Culture)

        Assert.True(lang.SetSection("fProva"))
        Assert.Equal("Test window", lang.CercaVoce("Titolo", "x"))
        Assert.Equal("OK", lang.CercaVoce("bOk", "x"))
        Assert.Equal("x", lang.CercaVoce("Assente", "x"))

        Assert.False(lang.SetSection("fAltro"))
        Assert.Equal("General title", lang.CercaVoce("Titolo", "x"))
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub ReadLangFromXml_NoLanguageElement_False()
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, "<other/>")
        Dim lang As New cLanguage
        Assert.False(lang.ReadLangFromXml(file))
        Assert.NotEqual("", lang.ExMessage)
        IO.File.Delete(file)
    End Sub
End Class
