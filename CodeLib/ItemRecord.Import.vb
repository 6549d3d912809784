Imports System.Data.SqlClient

' Import half of ItemRecord (ItemRecord.vb holds its fields and properties).
Partial Public Class ItemRecord

    ''' <summary>
    ''' Reads an item file written by XmlExporter.Export and stores it as a new item under
    ''' ParentID in the current library, with its files, pictures and web page. Afterwards CodeID,
    ''' Description and Syntax describe the new item. Text was exported as UTF-16 bytes and is
    ''' decoded the same way; an export without notes gets the file name as its description.
    ''' </summary>
    Public Sub Import(ByVal fileName As String)
        Dim ser As New System.Xml.Serialization.XmlSerializer(GetType(clsNode))
        Dim clsN As clsNode
        Dim reader As New System.Xml.XmlTextReader(fileName)
        Try
            clsN = CType(ser.Deserialize(reader), clsNode)
        Finally
            reader.Close()
        End Try

        Dim unicode As New System.Text.UnicodeEncoding()
        Description_ = clsN.Description
        If Description_ Is Nothing OrElse Description_.Trim() = "" Then
            Description_ = System.IO.Path.GetFileNameWithoutExtension(fileName)
        End If
        Syntax_ = clsN.Syntax

        Dim prefix As String = LibraryConfig.ConnectionPrefix
        LibraryConfig.Command = New SqlCommand("INSERT INTO [Items" & prefix & "] (Description, Code, bChild, iSort, ParentID, Notes, NotesText, Syntax) VALUES (@Description, @Code, @bChild, 99999998, @ParentID, @Notes, @NotesText, @Syntax);SELECT @Identity = SCOPE_IDENTITY();", LibraryConfig.Connection)
        With LibraryConfig.Command.Parameters
            .AddWithValue("@Description", Description_)
            .Add("@Code", SqlDbType.NText).Value = TextOf(unicode, clsN.Code)
            .AddWithValue("@bChild", clsN.bChild)
            .AddWithValue("@ParentID", ParentID_)
            .Add("@Notes", SqlDbType.NText).Value = TextOf(unicode, clsN.Notes)
            .Add("@NotesText", SqlDbType.NText).Value = TextOf(unicode, clsN.NotesText)
            .AddWithValue("@Syntax", clsN.Syntax)
        End With
        Dim identity As SqlParameter = LibraryConfig.Command.Parameters.Add("@Identity", SqlDbType.Int)
        identity.Direction = ParameterDirection.Output
        LibraryConfig.Command.ExecuteNonQuery()
        CodeID_ = CInt(identity.Value)
        LibraryConfig.Command.Dispose()

        For Each f As cFileItem In clsN.File
            ' Entries exported without content (a path as description) keep a NULL file.
            LibraryConfig.Command = New SqlCommand("INSERT INTO [Files" & prefix & "] (CodeID, Description, [FILE], OrigDateTime, [Size]) VALUES (@CodeID, @Description, @FILE, @OrigDateTime, @Size)", LibraryConfig.Connection)
            With LibraryConfig.Command.Parameters
                .AddWithValue("@CodeID", CodeID_)
                .AddWithValue("@Description", f.F_Description)
                .Add("@FILE", SqlDbType.Image).Value = IIf(f.F_File Is Nothing, DBNull.Value, f.F_File)
                .AddWithValue("@OrigDateTime", f.F_OrigDateTime)
                .AddWithValue("@Size", CInt(Val(f.F_Size)))
            End With
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()
        Next

        For Each pic As cPicItem In clsN.Pic
            LibraryConfig.Command = New SqlCommand("INSERT INTO [Pics" & prefix & "] (CodeID, Description, [FILE]) VALUES (@CodeID, @Description, @FILE)", LibraryConfig.Connection)
            With LibraryConfig.Command.Parameters
                .AddWithValue("@CodeID", CodeID_)
                .AddWithValue("@Description", pic.P_Description)
                .Add("@FILE", SqlDbType.Image).Value = IIf(pic.P_File Is Nothing, DBNull.Value, pic.P_File)
            End With
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()
        Next

        ' The web table needs the page bytes, so an export without a page adds no row.
        If clsN.W_File IsNot Nothing Then
            LibraryConfig.Command = New SqlCommand("INSERT INTO [Web" & prefix & "] (CodeID, Description, [FILE], TextBody) VALUES (@CodeID, @Description, @FILE, @TextBody)", LibraryConfig.Connection)
            With LibraryConfig.Command.Parameters
                .AddWithValue("@CodeID", CodeID_)
                .AddWithValue("@Description", CStr(IIf(clsN.W_Description Is Nothing, "", clsN.W_Description)))
                .Add("@FILE", SqlDbType.Image).Value = clsN.W_File
                .Add("@TextBody", SqlDbType.NText).Value = TextOf(unicode, clsN.W_TextBody)
            End With
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()
        End If

        clsN.Dispose()
    End Sub

    Private Shared Function TextOf(ByVal unicode As System.Text.UnicodeEncoding, ByVal data() As Byte) As String
        If data Is Nothing Then Return ""
        Return unicode.GetString(data)
    End Function

End Class
