' Loads and shows the content of the selected tree node: its notes text, its pictures and a stored
' web page. Each is read from a SQL table whose name joins a fixed word with
' LibraryConfig.ConnectionPrefix, and rows are filtered by the node's integer Tag. The loaders
' share the form fields _currentNode, _sqlText and _filePath and the shared LibraryConfig.Command
' and Reader. Each loader replaces the command and closes its reader before returning, so the next
' query starts on a free connection. Picture bytes go through SetImageFromBytes, while the other
' helpers switch the visible panel, restore the saved tab and swap tree node images.
#Region " Option Statements "

Option Strict On
Option Explicit On

#End Region

#Region " Imports "

Imports System.Data.SqlClient
Imports System.IO
Imports System.Text.RegularExpressions

#End Region

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements ICodeLibraryView

#Region " Variables "

#End Region

#Region " Methods "

    'Function to save the web page of the selected item to a file and show it in the browser.
    Private Function ExportPage() As Boolean
        ' Both locals start as Nothing, and the checks after the Try rely on that when the query
        ' fails or returns no row.
        Dim Web_File_Stream As FileStream
        Dim ItemFileStream() As Byte
        With Me
            ' Builds the cache path as BasePath, prefix, "-", Tag, "-", description and ".mht",
            ' with every InvalidCharPattern match replaced by "_". For example, Tag 42 with
            ' description "A/B" gives "...-42-A_B.mht" when the pattern matches "/".
            ._filePath = .BasePath & InvalidCharPattern.Replace(LibraryConfig.ConnectionPrefix, "_") & "-" & _currentNode.Tag.ToString() _
                         & "-" & InvalidCharPattern.Replace(lblDescription.Text, "_") & ".mht"
        End With

        ' The file on disk acts as a cache, so the database is read only when this path does not
        ' exist yet.
        If Not IO.File.Exists(_filePath) Then
            Try
                ' Selects the description and the stored page bytes from the Web table for the row
                ' whose CodeID equals the node's Tag.
                LibraryConfig.Command = New SqlCommand("SELECT [Description], [FILE] FROM [Web" & LibraryConfig.ConnectionPrefix & "] WHERE CodeID = " & CInt(_currentNode.Tag) & "", LibraryConfig.Connection)
                LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader(CommandBehavior.SingleResult)
                ' Only the first row is read; when there is no row, ItemFileStream stays Nothing.
                If LibraryConfig.Reader.Read() Then
                    Me._description = LibraryConfig.Reader("Description").ToString()
                    ItemFileStream = CType(LibraryConfig.Reader("FILE"), Byte())
                End If
                If Not ItemFileStream Is Nothing Then
                    Web_File_Stream = New FileStream(_filePath, FileMode.Create, FileAccess.Write)
                    Web_File_Stream.Write(ItemFileStream, 0, ItemFileStream.Length)
                Else
                    ' Emptying the path makes the File.Exists check below fail, so the method
                    ' shows a blank page and returns False.
                    Me._filePath = ""
                End If
            Catch ex As Exception
            End Try
            ' These closes sit outside the Try, so they run even when the query or the write threw
            ' and the Catch ended it quietly.
            If Not Web_File_Stream Is Nothing Then
                Web_File_Stream.Close()
            End If
            If Not LibraryConfig.Reader Is Nothing Then
                LibraryConfig.Reader.Close()
            End If
        End If

        With Me
            ' This check covers both a file written just now and one cached earlier.
            If IO.File.Exists(._filePath) Then
                With tpWeb
                    .Disabled = False
                End With
                ' Records the .mht path as the current URL even when the sibling .htm file is the
                ' one shown.
                ._currentUrl = _filePath
                SetToolBarState(True)
                ' Uses the same directory and base name with ".htm", so "lib\P-42-A_B.mht" is
                ' checked as "lib\P-42-A_B.htm" and shown instead when that file exists.
                Dim HTMLFilePath As String = IO.Path.GetDirectoryName(_filePath) & System.IO.Path.DirectorySeparatorChar _
                                             & IO.Path.GetFileNameWithoutExtension(_filePath) _
                                             & ".htm"
                If IO.File.Exists(HTMLFilePath) Then
                    NavigateTo(String.Concat("file://", HTMLFilePath))
                Else
                    NavigateTo(String.Concat("file://", _filePath))
                End If
                Return True
            Else
                SetToolBarState(False)
                NavigateTo("about:blank")
                Return False
            End If
        End With
    End Function

#Region " Panel / Tab Visibility "
    ''' <summary>
    ''' Shows one of the three containers and hides the other two; any other string changes nothing.
    ''' Choosing panelMain also clears the three status bar panels.
    ''' </summary>
    Private Sub ApplyPanelVisibility(ByVal ResponcePosition As String)
        Select Case ResponcePosition
            Case "panelMain"
                tbRoot.Visible = False
                tbContent.Visible = False
                panelMain.Visible = True

                sbpRowAndCol.Text = ""
                sbpElapsed.Text = ""
                InsPanel.Text = ""
            Case "tbRoot"
                panelMain.Visible = False
                tbContent.Visible = False
                tbRoot.Visible = True
            Case "tbContent"
                panelMain.Visible = False
                tbRoot.Visible = False
                tbContent.Visible = True
        End Select
    End Sub
#End Region

    ''' <summary>
    ''' An empty argument means the tab number is read from the saved "Settings"/"TabPage" value
    ''' under LibraryConfig.Passphrase, defaulting to "0". Values outside "0" to "5" leave the
    ''' selection as it is.
    ''' </summary>
    Private Sub RestoreSelectedTab(Optional ByVal nodePosition As String = "")
        If nodePosition = "" Then
            nodePosition = GetSetting(LibraryConfig.Passphrase, "Settings", "TabPage", "0")
        End If

        Select Case nodePosition
            Case "0"
                tbContent.SelectedIndex = 0
                tbContent.SelectedTab = tpNotes
            Case "1"
                tbContent.SelectedIndex = 1
                tbContent.SelectedTab = tpCode
            Case "2"
                tbContent.SelectedIndex = 2
                tbContent.SelectedTab = tpFiles
            Case "3"
                tbContent.SelectedIndex = 3
                tbContent.SelectedTab = tpWeb
            Case "4"
                tbContent.SelectedIndex = 4
                tbContent.SelectedTab = tpDependencies
            Case "5"
                tbContent.SelectedIndex = 5
                tbContent.SelectedTab = tpChildParent
        End Select
    End Sub

    ''' <summary>
    ''' A ComboBox_ID of 0 means the current node's Tag is used, and the notes box is cleared first.
    ''' A nonzero ID skips both. When no positive ID results, the method returns before building a
    ''' command.
    ''' </summary>
    Public Sub LoadNotes(Optional ByVal ComboBox_ID As Integer = 0)
        If Not _currentNode Is Nothing Then
            With _currentNode
                If Not .Tag Is Nothing AndAlso CInt(Me._currentNode.Tag) > 0 Then
                    If ComboBox_ID = 0 Then
                        Me.rtbNotesText.Text = ""
                        Me.rtbNotesText.Invalidate()
                        ComboBox_ID = CInt(.Tag)
                    End If
                End If
            End With
        End If
        If (ComboBox_ID > 0) Then
            With Me
                ._sqlText = "SELECT NotesText FROM [Items" & LibraryConfig.ConnectionPrefix & "] WHERE ID = " & ComboBox_ID & ""
            End With
            LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
        Else
            Exit Sub
        End If
        With Me.rtbNotesText
            ' The first column of the first row fills the notes box, and the command is disposed
            ' right after.
            .Text = LibraryConfig.Command.ExecuteScalar().ToString()
            LibraryConfig.Command.Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Clears the picture box and list, then resolves the code ID the same way LoadNotes does. Rows
    ''' come in descending ID order, so the highest-ID picture is the one decoded, shown and
    ''' selected. Later rows are only listed, each with its picture ID in Tag.
    ''' </summary>
    Public Sub LoadPictures(Optional ByVal Code_ID As Integer = 0)
        Dim PicLoaded As Boolean

        With Me.PictureBox1
            .Image = Nothing
        End With
        PictureList.Items.Clear()
        PictureList.Invalidate()

        If Not _currentNode Is Nothing AndAlso Not _currentNode.Tag Is Nothing AndAlso CInt(Me._currentNode.Tag) > 0 Then
            If Code_ID = 0 Then
                Code_ID = CInt(Me._currentNode.Tag)
            End If
        End If

        If (Code_ID > 0) Then
            Me._sqlText = "SELECT [ID], Description, [FILE] FROM [Pics" & LibraryConfig.ConnectionPrefix & "] WHERE CodeID = " & Code_ID & " ORDER BY ID DESC"
            LibraryConfig.Command = New SqlCommand(Me._sqlText, LibraryConfig.Connection)
            LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader(CommandBehavior.Default)
            PicLoaded = False
        Else
            Exit Sub
        End If

        While LibraryConfig.Reader.Read()
            With Me.PictureList
                Dim REALDR_ListViewItem As ListViewItem

                REALDR_ListViewItem = .Items.Add(LibraryConfig.Reader("Description").ToString())
                With REALDR_ListViewItem
                    .Tag = CInt(LibraryConfig.Reader("ID"))
                    ' PicLoaded makes sure only the first row's bytes are decoded; every row still
                    ' gets a list entry.
                    If Not PicLoaded Then
                        SetImageFromBytes(Me.PictureBox1, CType(LibraryConfig.Reader("FILE"), Byte()), LibraryConfig.Reader("Description").ToString(), PictureBoxEx.SizeModeEx.KeepRatio)
                        .Focused = True
                        .Selected = True
                        PicLoaded = True
                    End If
                End With
            End With
        End While
        ' Closing the reader and disposing the command leaves the shared LibraryConfig objects
        ' free for the next query.
        If Not LibraryConfig.Reader Is Nothing Then
            LibraryConfig.Reader.Close()
        End If
        If Not LibraryConfig.Command Is Nothing Then
            LibraryConfig.Command.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Shows a single picture by its Pics row ID. When Pic_ID is 0, the node's Tag takes its place
    ''' and is matched against the ID column, not CodeID.
    ''' </summary>
    Public Sub LoadPicture(ByVal Pic_ID As Integer)
        With Me.PictureBox1
            .Image = Nothing
        End With
        ' If the callling item is Not null, and it has a tag(which it should).
        If Not _currentNode Is Nothing Then
            ' If the tag for the item is greater than (0).
            If Not _currentNode.Tag Is Nothing AndAlso CInt(Me._currentNode.Tag) > 0 Then
                ' Change the local variable 'Pic_ID' to be equal to the tag of the 'CodeItem'.
                If Pic_ID = 0 Then
                    Pic_ID = CInt(_currentNode.Tag)
                End If
            End If
        End If
        If (Pic_ID > 0) Then
            Me._sqlText = "SELECT [Description], [FILE] FROM [Pics" & LibraryConfig.ConnectionPrefix & "] WHERE ID = " & Pic_ID & ""
            LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
            LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader(CommandBehavior.Default)
        Else
            Exit Sub
        End If

        If LibraryConfig.Reader.Read() Then
            Try
                ' If decoding fails here, the exception is dropped and the picture box stays
                ' empty.
                SetImageFromBytes(Me.PictureBox1, CType(LibraryConfig.Reader("FILE"), Byte()), LibraryConfig.Reader("Description").ToString(), PictureBoxEx.SizeModeEx.KeepRatio)
            Catch ex As Exception
            End Try
        End If
        If Not LibraryConfig.Reader Is Nothing Then
            LibraryConfig.Reader.Close()
        End If
        If Not LibraryConfig.Command Is Nothing Then
            LibraryConfig.Command.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' First tries to decode the bytes directly with Image.FromStream. If that throws, the bytes
    ''' are written to a file named fName in the "ZipTemp" temp directory. An ".ico" or ".icon" file
    ''' is then loaded as an icon and converted to a bitmap; any other extension shows the original
    ''' exception text.
    ''' </summary>
    Public Shared Sub SetImageFromBytes(ByRef DisplayBox As PictureBoxEx, ByRef displayImage() As Byte, ByVal fName As String, Optional ByVal sizing As PictureBoxEx.SizeModeEx = PictureBoxEx.SizeModeEx.KeepRatio)
        Dim temp As String
        Dim tempFileStream As FileStream

        ' if no pic is in the system, clear the picturebox
        DisplayBox.Image = Nothing

        Try
            ' Create a memorystream with the image data from the database.
            Dim m As New MemoryStream(displayImage)
            ' load image from memorystream into the picturebox.
            DisplayBox.Image = System.Drawing.Image.FromStream(m)
        Catch ex As Exception
            Dim newTemp As String = PrepareTempDirectory("ZipTemp")
            temp = newTemp & System.IO.Path.DirectorySeparatorChar & fName
            tempFileStream = New FileStream(temp, FileMode.Create, FileAccess.Write)
            tempFileStream.Write(displayImage, 0, displayImage.Length)
            tempFileStream.Close()
            ' displayImage is ByRef, so when the caller passed a variable, that variable is set to
            ' Nothing as well.
            displayImage = Nothing
            tempFileStream = New FileStream(temp, IO.FileMode.Open, IO.FileAccess.Read)

            ' The extension of fName decides the path, lowercased, so "logo.ICO" becomes ".ico"
            ' and takes the icon branch.
            Select Case System.IO.Path.GetExtension(temp).ToLower()
                Case ".ico", ".icon"
                    DisplayBox.Image = New System.Drawing.Icon(temp).ToBitmap()
                Case Else
                    MessageBox.Show(ex.ToString())
            End Select
            tempFileStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Checking menu command 0, or passing FitTheViewPort, gives Normal. Checking command 1 gives
    ''' Stretch, and anything else gives KeepRatio. Nothing happens when the box has no image.
    ''' </summary>
    Private Sub ApplySizeMode(ByRef DisplayBox As PictureBoxEx, Optional ByVal FitTheViewPort As Boolean = False)
        If Not (DisplayBox.Image Is Nothing) Then
            If _pictureSizeMenu.MenuCommands(0).Checked OrElse FitTheViewPort Then
                DisplayBox.ApplySizeMode(PictureBoxEx.SizeModeEx.Normal)
            ElseIf _pictureSizeMenu.MenuCommands(1).Checked Then
                DisplayBox.ApplySizeMode(PictureBoxEx.SizeModeEx.Stretch)
            Else
                DisplayBox.ApplySizeMode(PictureBoxEx.SizeModeEx.KeepRatio)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggles the expanded view of the code items when the menu command is enabled.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="System.Windows.Forms.TreeViewEventArgs" /> instance containing the event data.</param>
    Private Sub OnCodeItemsSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        ' Acts only while the second command of the first top-level menu is enabled, and focus
        ' returns to the tree afterwards.
        If _menuControl.MenuCommands(0).MenuCommands(1).Enabled Then
            Call ToggleExpandCollapseView()
            tvCodeItems.Select()
        End If
    End Sub

    ''' <summary>
    ''' Toggles the node images.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="System.Windows.Forms.TreeViewEventArgs" /> instance containing the event data.</param>
    Private Sub OnCodeItemsBeforeSelect(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs)
        ' The image depends on the Tag: no Tag, a Tag of 0, or a positive Tag. A positive Tag is
        ' further split by whether the node has children, since LastNode is Nothing only when it
        ' has none.
        If e.Node.Tag Is Nothing Then
            e.Node.ImageIndex = 14
            e.Node.SelectedImageIndex = 14
        Else
            If CInt(e.Node.Tag) = 0 Then
                e.Node.ImageIndex = 1
                e.Node.SelectedImageIndex = 1
            Else
                If e.Node.LastNode Is Nothing Then
                    e.Node.ImageIndex = 5
                    e.Node.SelectedImageIndex = 6
                Else
                    e.Node.ImageIndex = 3
                    e.Node.SelectedImageIndex = 3
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggles the node images.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="e">The <see cref="System.Windows.Forms.TreeViewEventArgs" /> instance containing the event data.</param>
    Private Sub OnCodeItemsAfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)
        ' Follows the same cases as the before-select handler. Only the indexes for a zero Tag and
        ' for a node with children differ; a childless node keeps 5 and 6 in both handlers.
        If e.Node.Tag Is Nothing Then
            e.Node.ImageIndex = 14
            e.Node.SelectedImageIndex = 14
        Else
            If CInt(e.Node.Tag) = 0 Then
                e.Node.ImageIndex = 0
                e.Node.SelectedImageIndex = 0
            Else
                If e.Node.LastNode Is Nothing Then
                    e.Node.ImageIndex = 5
                    e.Node.SelectedImageIndex = 6
                Else
                    e.Node.ImageIndex = 2
                    e.Node.SelectedImageIndex = 2
                End If
            End If
        End If
    End Sub

#End Region

End Class
