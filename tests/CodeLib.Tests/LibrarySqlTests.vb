Imports System.Data.SqlClient

' Issue 8: an item exported by XmlExporter.Export comes back through ItemRecord.Import as a new
' item under the chosen parent, in a library made by NewTableForm, on the SQL Server stand-in.
Public Class LibrarySqlTests

    Friend Shared Sub Execute(ByVal sql As String)
        Using command As New SqlCommand(sql, LibraryConfig.Connection)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ' Opens CodeLib as MainForm.LoadCodeTables does: through master with CREATE DATABASE when it is missing.
    Friend Shared Sub OpenCodeLib()
        Dim login As String = "data source=" & Environment.GetEnvironmentVariable("CODELIB_TEST_SERVER") & ";user id=" & Environment.GetEnvironmentVariable("CODELIB_TEST_USER") & ";password=" & Environment.GetEnvironmentVariable("CODELIB_TEST_PASSWORD") & ";"
        Try
            LibraryConfig.Connection = New SqlConnection("initial catalog=CodeLib;" & login)
            LibraryConfig.Connection.Open()
        Catch
            LibraryConfig.Connection = New SqlConnection("initial catalog=master;" & login)
            LibraryConfig.Connection.Open()
            Using command As New SqlCommand("SELECT * FROM master.dbo.sysdatabases WHERE name = 'CodeLib'", LibraryConfig.Connection)
                If command.ExecuteScalar() Is Nothing Then Execute("CREATE DATABASE CodeLib")
            End Using
            Execute("USE CodeLib")
        End Try
        Try
            Execute("SELECT TableName, bCheck FROM [CodeTable]")
        Catch
            Execute("CREATE TABLE [CodeTable] ([TableName] [nvarchar] (50) COLLATE Chinese_Taiwan_Stroke_CI_AS NOT NULL PRIMARY KEY ,[bCheck] [bit] NOT NULL DEFAULT 1 ,[CreateTime] [datetime] NOT NULL DEFAULT (GETDATE()) ,[LastOpenTime] [datetime] NOT NULL DEFAULT (GETDATE())) ON [PRIMARY]")
        End Try
    End Sub

    ' NewTableForm's OK handler is called by name, as the form is never shown.
    Friend Shared Sub CreateLibrary(ByVal name As String)
        Using form As New NewTableForm
            form.TextBox1.Text = name
            GetType(NewTableForm).GetMethod("btnOK_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, New Object() {form, EventArgs.Empty})
        End Using
        LibraryConfig.ConnectionPrefix = name
    End Sub

    <Fact>
    Public Sub ExportedItemImportsAsANewItemUnderTheParent()
        OpenCodeLib()
        CreateLibrary("T" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Dim prefix As String = LibraryConfig.ConnectionPrefix

        Dim id As Integer
        Using command As New SqlCommand("INSERT INTO [Items" & prefix & "] (Description, Code, bChild, iSort, ParentID, Notes, NotesText, Syntax) VALUES (@d, @c, 1, 1, 0, '', '', 3);SELECT CAST(SCOPE_IDENTITY() AS int)", LibraryConfig.Connection)
            command.Parameters.AddWithValue("@d", "Quick sort")
            command.Parameters.AddWithValue("@c", "Sub Sort()")
            id = CInt(command.ExecuteScalar())
        End Using
        Using command As New SqlCommand("INSERT INTO [Files" & prefix & "] (CodeID, Description, [File], OrigDateTime, [Size]) VALUES (@id, 'readme.txt', @f, GETDATE(), 3)", LibraryConfig.Connection)
            command.Parameters.AddWithValue("@id", id)
            command.Parameters.Add("@f", SqlDbType.Image).Value = New Byte() {1, 2, 3}
            command.ExecuteNonQuery()
        End Using

        Dim exportFile As String = Path.Combine(Path.GetTempPath(), prefix & ".xml")
        Dim exporter As New XmlExporter
        exporter._exportForm = New ExportDialog
        exporter.CodeID = id
        exporter.Export(exportFile)

        Dim record As New ItemRecord
        record.ParentID = id
        record.Import(exportFile)

        Assert.NotEqual(id, record.CodeID)
        Using command As New SqlCommand("SELECT Description, Code, ParentID, Syntax FROM [Items" & prefix & "] WHERE ID = " & record.CodeID, LibraryConfig.Connection)
            Using reader As SqlDataReader = command.ExecuteReader()
                Assert.True(reader.Read())
                Assert.Equal("Quick sort", reader("Description").ToString())
                Assert.Equal("Sub Sort()", reader("Code").ToString())
                Assert.Equal(id, CInt(reader("ParentID")))
                Assert.Equal(3, CInt(reader("Syntax")))
            End Using
        End Using
        Using command As New SqlCommand("SELECT [File] FROM [Files" & prefix & "] WHERE CodeID = " & record.CodeID, LibraryConfig.Connection)
            Assert.Equal(New Byte() {1, 2, 3}, CType(command.ExecuteScalar(), Byte()))
        End Using
    End Sub

End Class
