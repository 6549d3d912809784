' Exports one library item, picked by CodeID, to an XML file, and declares ItemRecord, whose
' values are exposed through read-only properties. XmlExporter.Export reads the item row and its
' related file, picture and web rows through the shared LibraryConfig connection, command and
' reader. It fills a single clsNode whose cFile and PictureCollection lists collect the child
' rows. Four check boxes on the attached ExportDialog decide which tables are read, so _exportForm
' and CodeID must both be set before Export runs.
Imports System.Data.SqlClient

Public Class ItemRecord
    Dim ParentID_ As Integer
    Dim CodeID_ As Integer
    Dim Description_ As String
    Dim Syntax_ As Integer
    Public Property ParentID() As Integer
        Get
        End Get
        Set(ByVal Value As Integer)
            ParentID_ = Value
        End Set
    End Property
    Public ReadOnly Property CodeID() As Integer
        Get
            Return CodeID_
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return Description_
        End Get
    End Property
    Public ReadOnly Property Syntax() As Integer
        Get
            Return Syntax_
        End Get
    End Property
End Class

Public Class XmlExporter

    ''' <summary>
    ''' Supplies cbNotes, cbFile, cbPic and cbWeb, which choose the tables Export reads; must be
    ''' assigned before Export is called.
    ''' </summary>
    Public _exportForm As ExportDialog
    Dim CodeID_ As Integer
    Public Sub Export(ByVal strPath As String)
        Dim ser As New System.Xml.Serialization.XmlSerializer(GetType(clsNode))
        Dim clsN As New clsNode
        Dim strSQL As String

        If _exportForm.cbNotes.Checked Then
            ' Only this query fills Description, Code, bChild, the notes and Syntax, so with
            ' cbNotes unchecked those fields keep their defaults in the XML. Each table name gets
            ' LibraryConfig.ConnectionPrefix appended inside the brackets.
            strSQL = "SELECT Description, Code, bChild, Notes, NotesText, Syntax FROM [Items" & LibraryConfig.ConnectionPrefix & "] WHERE ID = " & CodeID_ & ""
            LibraryConfig.Command = New SqlCommand(strSQL, LibraryConfig.Connection)
            LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()
            Try

                ' At most one row is read. Text columns are stored as UTF-16 bytes from
                ' UnicodeEncoding, so a 5-character Code becomes 10 bytes.
                If LibraryConfig.Reader.Read Then
                    clsN.Description = LibraryConfig.Reader("Description").ToString
                    clsN.Code = New System.Text.UnicodeEncoding().GetBytes(LibraryConfig.Reader("Code").ToString)
                    clsN.bChild = (LibraryConfig.Reader("bChild"))
                    clsN.Notes = New System.Text.UnicodeEncoding().GetBytes(LibraryConfig.Reader("Notes").ToString)
                    clsN.NotesText = New System.Text.UnicodeEncoding().GetBytes(LibraryConfig.Reader("NotesText").ToString)
                    clsN.Syntax = (LibraryConfig.Reader("Syntax"))
                End If

            Finally
                ' The reader lives on the shared LibraryConfig, so it is closed and cleared here
                ' before the next query reuses the same connection.
                If Not LibraryConfig.Reader Is Nothing Then
                    LibraryConfig.Reader.Close()
                    LibraryConfig.Reader = Nothing
                End If
            End Try

        End If

        If _exportForm.cbFile.Checked Then
            strSQL = "SELECT * FROM [Files" & LibraryConfig.ConnectionPrefix & "] WHERE CodeID = " & CodeID_ & ""
            LibraryConfig.Command = New SqlCommand(strSQL, LibraryConfig.Connection)
            LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()
            Try
                While LibraryConfig.Reader.Read()
                    Dim F As String
                    F = LibraryConfig.Reader.Item("Description").ToString
                    ' A colon after the first character leaves out the file bytes and keeps only
                    ' the name, date and size. For example, "C:\a.txt" has its colon at index 1
                    ' and gets Nothing, while "a.txt" (index -1) and ":a" (index 0) take the File
                    ' column.
                    If F.IndexOf(":"c) > 0 Then
                        clsN.File.Add(New cFileItem(F, CType(Nothing, Byte()), (LibraryConfig.Reader("OrigDateTime")), LibraryConfig.Reader("Size").ToString))
                    Else
                        clsN.File.Add(New cFileItem(F, _
                                      LibraryConfig.Reader.Item("File"), _
                                      LibraryConfig.Reader.Item("OrigDateTime"), _
                                      LibraryConfig.Reader.Item("Size").ToString))
                    End If
                End While

            Finally
                If Not LibraryConfig.Reader Is Nothing Then
                    LibraryConfig.Reader.Close()
                    LibraryConfig.Reader = Nothing
                End If
            End Try
        End If

        If _exportForm.cbPic.Checked Then
            strSQL = "SELECT * FROM [Pics" & LibraryConfig.ConnectionPrefix & "] WHERE CodeID = " & CodeID_ & ""
            LibraryConfig.Command = New SqlCommand(strSQL, LibraryConfig.Connection)
            LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()
            Try
                While LibraryConfig.Reader.Read()
                    ' Each Pics row becomes one cPicItem holding its description and raw File
                    ' bytes.
                    clsN.Pic.Add(New cPicItem(LibraryConfig.Reader.Item("Description").ToString, _
                                  LibraryConfig.Reader.Item("File")))
                End While

            Finally
                If Not LibraryConfig.Reader Is Nothing Then
                    LibraryConfig.Reader.Close()
                    LibraryConfig.Reader = Nothing
                End If
            End Try
        End If

        If _exportForm.cbWeb.Checked Then

            ' HTML Tables Serialization
            strSQL = "SELECT * FROM [Web" & LibraryConfig.ConnectionPrefix & "] WHERE CodeID = " & CodeID_ & ""
            LibraryConfig.Command = New SqlCommand(strSQL, LibraryConfig.Connection)
            LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()

            Try
                ' Each row overwrites the same three W_ fields, so when several Web rows match,
                ' only the last one reaches the XML.
                While LibraryConfig.Reader.Read()
                    clsN.W_Description = LibraryConfig.Reader.Item("Description").ToString

                    clsN.W_File = LibraryConfig.Reader.Item("File")
                    clsN.W_TextBody = New System.Text.UnicodeEncoding().GetBytes(LibraryConfig.Reader.Item("TextBody").ToString)
                End While

            Finally
                If Not LibraryConfig.Reader Is Nothing Then
                    LibraryConfig.Reader.Close()
                End If
            End Try
        End If

        ' Releases the shared command once the queries are done and clears it for later callers.
        If Not LibraryConfig.Command Is Nothing Then
            LibraryConfig.Command.Dispose()
            LibraryConfig.Command = Nothing
        End If

        ' Writes indented XML to strPath in the system default encoding. The node is then
        ' disposed, which drops its byte arrays and child lists.
        Dim writer As New System.Xml.XmlTextWriter(strPath, System.Text.Encoding.Default)
        writer.Formatting = System.Xml.Formatting.Indented
        ser.Serialize(writer, clsN)
        writer.Close()
        writer = Nothing
        ser = Nothing
        clsN.Dispose()
        clsN = Nothing
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Export uses this value as the ID in the Items query and as CodeID in the Files, Pics and Web
    ''' queries.
    ''' </summary>
    Public WriteOnly Property CodeID() As Integer
        Set(ByVal Value As Integer)
            CodeID_ = Value
        End Set
    End Property
End Class
