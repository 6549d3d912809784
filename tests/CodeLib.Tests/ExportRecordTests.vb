' The XML export job serializes a clsNode (ItemRecord.vb, XmlExporter.Export) and the import job reads it back.
Public Class ExportRecordTests

    <Fact>
    Public Sub ExportedNodeReadsBackWithItsFilesAndPictures()
        Dim node As New clsNode
        node.Description = "Quick sort"
        node.Code = New System.Text.UnicodeEncoding().GetBytes("Sub Sort()")
        node.bChild = True
        node.Syntax = 3
        node.File.Add(New cFileItem("readme.txt", New Byte() {1, 2, 3}, New Date(2024, 5, 6), "3"))
        Dim pic As New cPicItem
        pic.P_Description = "shot.png"
        pic.P_File = New Byte() {9, 8}
        node.Pic.Add(pic)

        Dim ser As New System.Xml.Serialization.XmlSerializer(GetType(clsNode))
        Dim sw As New StringWriter()
        ser.Serialize(sw, node)
        Dim back = CType(ser.Deserialize(New StringReader(sw.ToString())), clsNode)

        Assert.Equal("Quick sort", back.Description)
        Assert.Equal("Sub Sort()", New System.Text.UnicodeEncoding().GetString(back.Code))
        Assert.True(back.bChild)
        Assert.Equal(3, back.Syntax)
        Assert.Equal(1, back.File.Count)
        Assert.Equal("readme.txt", back.File(0).F_Description)
        Assert.Equal(New Byte() {1, 2, 3}, back.File(0).F_File)
        Assert.Equal(1, back.Pic.Count)
        Assert.Equal(New Byte() {9, 8}, back.Pic(0).P_File)
    End Sub

End Class
