' Copies or moves a branch of the code-library tree, with its database rows and saved page files,
' from one library to another, and checks whether a drop target lies outside a source branch.
' SaveNodes reads each source row through the passed connection and writes copies through
' LibraryConfig.Connection, chaining each child row to the new item ID. It then adds a matching
' tree node and recurses into children before moving on to the next sibling. The shared Mode field
' picks copy or move, and LibraryConfig.Command and Reader are reused for every step, so each
' reader is closed before the next one opens.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements ICodeLibraryView


#Region " Members "

    ''' <summary>
    ''' Walks nSource and each following sibling, rebuilding every node under nTarget. sBase names
    ''' the source tables and ConnectionPrefix names the destination tables. With bMove True, only
    ''' the first node is handled, without its children, and its new ID is returned; otherwise the
    ''' result is Nothing.
    ''' </summary>
    Private Function SaveNodes(ByVal nSource As TreeNode, ByVal nTarget As TreeNode, ByVal conn As SqlConnection, ByVal sBase As String, Optional ByVal bMove As Boolean = False) As String

        Dim sCode As String
        Dim sNewID As String = Nothing
        Dim sNotes As String
        Dim sNotesText As String
        Dim nNewNode As TreeNode = Nothing
        Dim sTextBody As String
        Dim sDestFile As String
        Dim dt As DateTime

        While Not nSource Is Nothing
            ' A nonzero Mode means copy and zero means move; the same test decides the file
            ' handling and the deletion further down.
            If Mode <> 0 Then
                _statusReporter.ShowWait("Copy " & nSource.Text & "...")
            Else
                _statusReporter.ShowWait("Move " & nSource.Text & "...")
            End If

            LibraryConfig.Command = New SqlCommand("SELECT * FROM [Items" & sBase & "] WHERE ID = " & CStr(CInt(nSource.Tag)), conn)
            LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()
            ' A missing source row ends the whole sibling walk, not just this node, and the
            ' function returns Nothing.
            If Not LibraryConfig.Reader.Read() Then
                If Not LibraryConfig.Reader Is Nothing Then LibraryConfig.Reader.Close()
                Exit While
            End If

            ' The fixed iSort value is only a placeholder, because the real sort key is the
            ' identity value, which is unknown until after the insert.
            _sqlText = "INSERT INTO [Items" & LibraryConfig.ConnectionPrefix & "] (Description, Code, iSort , ParentID, Notes, NotesText) VALUES (@Description, @Code, " & CStr(99999998) & ", " & CStr(CInt(nTarget.Tag)) & ", @Notes, @NotesText);"
            LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
            LibraryConfig.Command.Parameters.AddWithValue("@Description", LibraryConfig.Reader("Description").ToString())
            sCode = LibraryConfig.Reader("Code").ToString()
            sNotes = LibraryConfig.Reader("Notes").ToString()
            sNotesText = LibraryConfig.Reader("NotesText").ToString()
            LibraryConfig.Command.Parameters.Add("@Code", SqlDbType.NText, sCode.Length).Value = sCode
            LibraryConfig.Command.Parameters.Add("@Notes", SqlDbType.NText, sNotes.Length).Value = sNotes
            LibraryConfig.Command.Parameters.Add("@NotesText", SqlDbType.NText, sNotesText.Length).Value = sNotesText
            LibraryConfig.Command.ExecuteNonQuery()
            If Not LibraryConfig.Command Is Nothing Then LibraryConfig.Command.Dispose()

            ' @@IDENTITY gives the last identity created on this connection, so it has to run
            ' right after the item insert and before any other insert on it.
            LibraryConfig.Command = New SqlCommand("SELECT @@IDENTITY", LibraryConfig.Connection)
            sNewID = LibraryConfig.Command.ExecuteScalar().ToString()
            If Not LibraryConfig.Command Is Nothing Then LibraryConfig.Command.Dispose()

            ' The new row sorts by its own ID; for example, if the new ID is 57, both iSort and
            ' the WHERE clause use 57.
            _sqlText = "UPDATE [Items" & LibraryConfig.ConnectionPrefix & "] SET iSort = " & sNewID & " WHERE ID = " & sNewID & ";"
            LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
            LibraryConfig.Command.ExecuteNonQuery()
            If Not LibraryConfig.Command Is Nothing Then LibraryConfig.Command.Dispose()
            ' The item reader stays open until here because the insert parameters above read from
            ' it.
            If Not LibraryConfig.Reader Is Nothing Then LibraryConfig.Reader.Close()

            ' Attached files
            _sqlText = "SELECT * FROM [Files" & sBase & "] WHERE CodeID = " & CStr(CInt(nSource.Tag))
            ' Attached files, pictures and web pages below are each re-inserted with CodeID set to
            ' sNewID, so they follow the new item rather than the source one.
            LibraryConfig.Command = New SqlCommand(_sqlText, conn)
            LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()
            Try
                While LibraryConfig.Reader.Read()
                    ' The original timestamp is passed as a typed DateTime parameter so it carries
                    ' over unchanged.
                    dt = CDate(LibraryConfig.Reader("OrigDateTime"))
                    _sqlText = "INSERT INTO [Files" & LibraryConfig.ConnectionPrefix & "] (CodeID, Description, [FILE], OrigDateTime, [Size]) VALUES (" & sNewID & ", @Description, @FILE, @OrigDateTime, " & LibraryConfig.Reader("Size").ToString() & ")"
                    LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                    LibraryConfig.Command.Parameters.AddWithValue("@Description", LibraryConfig.Reader("Description").ToString())
                    ' The byte length of the blob sets the parameter size; a DBNull File value
                    ' would fail this cast.
                    LibraryConfig.Command.Parameters.Add("@FILE", SqlDbType.Image, CType(LibraryConfig.Reader("File"), Byte()).Length).Value = CType(LibraryConfig.Reader("File"), Byte())
                    LibraryConfig.Command.Parameters.Add("@OrigDateTime", SqlDbType.DateTime).Value = dt
                    LibraryConfig.Command.ExecuteNonQuery()
                    If Not LibraryConfig.Command Is Nothing Then LibraryConfig.Command.Dispose()
                End While
            Finally
                If Not LibraryConfig.Reader Is Nothing Then LibraryConfig.Reader.Close()
            End Try

            ' Pictures
            _sqlText = "SELECT * FROM [Pics" & sBase & "] WHERE CodeID = " & CStr(CInt(nSource.Tag))
            LibraryConfig.Command = New SqlCommand(_sqlText, conn)
            LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()
            While LibraryConfig.Reader.Read()
                _sqlText = "INSERT INTO [Pics" & LibraryConfig.ConnectionPrefix & "] (CodeID, Description, [FILE]) VALUES (" & sNewID & ", @Description, @FILE)"
                LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                LibraryConfig.Command.Parameters.AddWithValue("@Description", LibraryConfig.Reader("Description").ToString())
                LibraryConfig.Command.Parameters.Add("@FILE", SqlDbType.Image, CType(LibraryConfig.Reader("File"), Byte()).Length).Value = CType(LibraryConfig.Reader("File"), Byte())
                LibraryConfig.Command.ExecuteNonQuery()
                If Not LibraryConfig.Command Is Nothing Then LibraryConfig.Command.Dispose()
            End While
            If Not LibraryConfig.Reader Is Nothing Then LibraryConfig.Reader.Close()

            ' Web pages
            _sqlText = "SELECT * FROM [Web" & sBase & "] WHERE CodeID = " & CStr(CInt(nSource.Tag))
            LibraryConfig.Command = New SqlCommand(_sqlText, conn)
            LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()
            While LibraryConfig.Reader.Read()
                _sqlText = "INSERT INTO [Web" & LibraryConfig.ConnectionPrefix & "] (CodeID, Description, [FILE], TextBody) VALUES (" & sNewID & ", @Description, @FILE, @TextBody)"
                LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                LibraryConfig.Command.Parameters.AddWithValue("@Description", LibraryConfig.Reader("Description").ToString())
                ' TextBody is read into a local so its length can size the NText parameter.
                sTextBody = LibraryConfig.Reader("TextBody").ToString()
                LibraryConfig.Command.Parameters.Add("@FILE", SqlDbType.Image, CType(LibraryConfig.Reader("File"), Byte()).Length).Value = CType(LibraryConfig.Reader("File"), Byte())
                LibraryConfig.Command.Parameters.Add("@TextBody", SqlDbType.NText, sTextBody.Length).Value = sTextBody
                LibraryConfig.Command.ExecuteNonQuery()
                If Not LibraryConfig.Command Is Nothing Then LibraryConfig.Command.Dispose()
            End While
            If Not LibraryConfig.Reader Is Nothing Then LibraryConfig.Reader.Close()

            ' Saved page file
            _filePath = BasePath & InvalidCharPattern.Replace(sBase, "_") & "-" & nSource.Tag.ToString() & "-" & InvalidCharPattern.Replace(nSource.Text, "_") & ".mht"
            ' The saved page name is built from the sanitized library prefix, the item ID and the
            ' sanitized node text, for example Base-12-Title.mht becoming Dest-57-Title.mht. A
            ' copy keeps the source file; a move first deletes any file already at the destination
            ' name, because File.Move will not overwrite.
            If File.Exists(_filePath) Then
                If Mode <> 0 Then
                    File.Copy(_filePath, BasePath & InvalidCharPattern.Replace(LibraryConfig.ConnectionPrefix, "_") & "-" & sNewID & "-" & InvalidCharPattern.Replace(nSource.Text, "_") & ".mht")
                Else
                    sDestFile = BasePath & InvalidCharPattern.Replace(LibraryConfig.ConnectionPrefix, "_") & "-" & sNewID & "-" & InvalidCharPattern.Replace(nSource.Text, "_") & ".mht"
                    If File.Exists(sDestFile) Then File.Delete(sDestFile)
                    File.Move(_filePath, sDestFile)
                End If
            End If

            ' The new node is registered in collNodeKeys under its new ID, and the recursion below
            ' looks it up there to find the parent for the children.
            nNewNode = nTarget.Nodes.Add(nSource.Text)
            nNewNode.Tag = sNewID
            _currentItem.collNodeKeys.Add(nNewNode, sNewID)
            dt = Now
            ' The third argument is True when the source node has no children.
            PopulateListFromNode(CType(NodeRegistry(LibraryConfig.ConnectionPrefix), CodeDocument), nNewNode, nSource.LastNode Is Nothing, dt.ToString())

            ' For a move, only the source Items row is deleted here, and the source node is then
            ' removed from the item lists, search results, bookmarks and the source key
            ' collection.
            If Mode = 0 Then
                _sqlText = "DELETE FROM [Items" & sBase & "] WHERE ID = " & CStr(CInt(nSource.Tag))
                LibraryConfig.Command = New SqlCommand(_sqlText, conn)
                LibraryConfig.Command.ExecuteNonQuery()
                LibraryConfig.Command.Dispose()
                RemoveNodeItems(CType(NodeRegistry(sBase), CodeDocument), nSource)
                SyncSearchItems(nSource, sBase)
                RemoveBookmarkByText(nSource, sBase)
                CType(NodeRegistry(sBase), CodeDocument).collNodeKeys.Remove(CStr(nSource.Tag))
            End If

            If bMove Then
                Return nNewNode.Tag.ToString()
            End If

            If Not nSource.Nodes Is Nothing AndAlso nSource.Nodes.Count > 0 Then
                ' The recursive call handles the first child and, through its own sibling loop,
                ' all the other children. It always passes False so that whole subtrees are
                ' copied.
                SaveNodes(nSource.Nodes(0), CType(_currentItem.collNodeKeys(CStr(nNewNode.Tag)), TreeNode), conn, sBase, False)
            End If

            nSource = nSource.NextNode
        End While

        Return Nothing
    End Function

    ''' <summary>
    ''' Climbs from nodeTarget through its parents and returns False as soon as it meets nodeSource.
    ''' A True result therefore means the target is neither the source itself nor anywhere inside
    ''' the source's branch.
    ''' </summary>
    Private Function IsOutsideBranch(ByVal nodeSource As TreeNode, ByVal nodeTarget As TreeNode) As Boolean
        Dim nResult As Boolean
        Dim nParent As TreeNode
        nParent = nodeTarget
        While Not nParent Is Nothing
            If nParent Is nodeSource Then
                nResult = False
                Return nResult
            End If
            nParent = nParent.Parent
        End While
        nResult = True
        Return nResult
    End Function

#End Region


End Class
