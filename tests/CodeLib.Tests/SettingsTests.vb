' Issue 6: stored passwords, the language file and the configuration XML (LibraryConfig.vb, LanguageFile.vb, CodeLib.xml).
Public Class SettingsTests

    <Fact>
    Public Sub ProfilePasswordEncryptsAndDecryptsWithTheAppLabel()
        Dim secret As String = LibraryConfig.EncryptString("s3cret!", LibraryConfig.AppLabel)
        Assert.NotEqual("s3cret!", secret)
        Assert.Equal("s3cret!", LibraryConfig.DecryptString(secret, LibraryConfig.AppLabel))
    End Sub

    <Fact>
    Public Sub LanguageFileReadsACaptionFromTheShippedEnglishFile()
        Dim lf As New LanguageFile
        lf.fileName = "lang\english.xml"
        Assert.Equal("Contents", lf.GetText("contents"))
    End Sub

    <Fact>
    Public Sub ConfigFileHasAProfileListWithNoSelectedItem()
        ' Where ConfigPath points at start (other tests point it at a copy with a selected profile).
        Dim doc As New System.Xml.XmlDocument
        doc.Load(Path.Combine(Application.StartupPath, "CodeLib.xml"))
        Assert.NotNull(doc.SelectSingleNode("/CodeLib/ConnectionProfileList"))
        Assert.Equal(0, doc.SelectNodes("/CodeLib/ConnectionProfileList/item[@selected='1']").Count)
    End Sub

    ' Issue 8: a TOOL element of the configuration file survives reading and writing.
    <Fact>
    Public Sub ToolEntryKeepsEveryAttributeThroughTheConfigXml()
        Dim doc As New System.Xml.XmlDocument
        doc.LoadXml("<CodeLib><TOOL Title=""Notepad"" FileName=""notepad.exe"" Arguments=""$file"" WorkingDirectory=""C:\Temp""/></CodeLib>")
        Dim original As System.Xml.XmlElement = CType(doc.DocumentElement.FirstChild, System.Xml.XmlElement)

        Dim saved As System.Xml.XmlElement = New ToolEntry(original).Save(New System.Xml.XmlDocument)

        Assert.Equal("TOOL", saved.Name)
        For Each name As String In New String() {"Title", "FileName", "Arguments", "WorkingDirectory"}
            Assert.Equal(original.GetAttribute(name), saved.GetAttribute(name))
        Next
    End Sub

End Class
