' The language file named in the options is applied to the main window at the start (LanguageFile.vb).
Public Class SettingsTests

    <Fact>
    Public Sub StartAppliesTheLanguageFile()
        Dim form = StartProgram()
        ' Built as "Library", the search list's column reads "Database" in english.xml.
        Assert.Equal("Database", form.lvSearch.Columns(1).Text)
        CloseProgram(form)
    End Sub

End Class
