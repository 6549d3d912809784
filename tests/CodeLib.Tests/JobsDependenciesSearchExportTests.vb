Imports System.Data.SqlClient

' Dependencies, search, bookmarks, export and import, run through MainForm's own
' handlers on a library made by NewTableForm on the SQL Server stand-in. Dialogs and message
' boxes are worked by a timer while they wait, as a user would answer them.
Public Class JobsDependenciesSearchExportTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test and calls Dispose after it, so every
    ''' test gets its own MainForm and its own freshly created library.
    ''' </summary>
    Private ReadOnly form As New MainForm()
    ''' <summary>
    ''' Prefix of the library made in the constructor; every table name is built from it, as in
    ''' "Items" &amp; library or "Depend" &amp; library. It keeps pointing at this library after a
    ''' test creates another one and LibraryConfig.ConnectionPrefix moves on.
    ''' </summary>
    Private ReadOnly library As String
    Private ReadOnly alpha, beta As Integer
    ''' <summary>
    ''' PNG bytes of a 4x3 bitmap, stored both as a picture and as a web page file; the export and
    ''' import tests compare files and columns against these exact bytes.
    ''' </summary>
    Private ReadOnly picture As Byte()

    ''' <summary>
    ''' Order matters: CreateLibrary changes LibraryConfig.ConnectionPrefix, which is read at once
    ''' into library. The rows are inserted before InitializeMainView and OpenDatabase so the opened
    ''' tree already holds both items.
    ''' </summary>
    Public Sub New()
        OpenCodeLib()
        CreateLibrary("J" & Guid.NewGuid().ToString("N").Substring(0, 8))
        library = LibraryConfig.ConnectionPrefix
        Using bmp As New Bitmap(4, 3), stream As New MemoryStream()
            bmp.Save(stream, Imaging.ImageFormat.Png)
            picture = stream.ToArray()
        End Using
        ' Only alpha has code text, so the code search for "QuickSort" can hit alpha alone; beta's
        ' notes carry the word "interval" that the quick search looks for.
        alpha = AddItem(library, "Alpha sort", "Sub QuickSort(a() As Integer)", "Quicksort notes: pivot partition", 1)
        beta = AddItem(library, "Beta search", "", "Binary search notes: halve the interval", 2)
        ' beta's picture, pic2.png, is what the dependency preview lists, and the HTML export of
        ' alpha is expected to carry it because beta is alpha's dependency.
        Sql("INSERT INTO [Pics" & library & "] (CodeID, Description, [FILE]) VALUES (@a, 'pic2.png', @p)", beta, picture)
        ' alpha's stored web page: TextBody is what the web search option matches, and [FILE] is
        ' compared after the XML round trip and exported as an .mht file.
        Sql("INSERT INTO [Web" & library & "] (CodeID, Description, [FILE], TextBody) VALUES (@a, 'http://127.0.0.1/', @p, 'stored web page of alpha')", alpha, picture)

        LibraryConfig.IsEnabled = True
        LibraryConfig.Store.fileName = "lang\english.xml"
        Run("InitializeMainView")
        ' Reading Handle creates the window handle, so the form exists as a window before ResetUI
        ' and OpenDatabase run against its controls.
        Dim handle As IntPtr = form.Handle
        Run("ResetUI")
        ' Opens the new library so its items are in tvCodeItems and in the current document's node
        ' keys that NodeOf reads.
        form.OpenDatabase(library, True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only WaitForm windows left open by a test are closed here; ToList takes a copy first,
        ' because closing a form removes it from Application.OpenForms while it is being
        ' enumerated.
        For Each f As Form In Application.OpenForms.OfType(Of WaitForm)().ToList()
            f.Close()
        Next
        form.Dispose()
        ' The open libraries are kept in a Shared registry; the next test starts with none.
        MainForm.NodeRegistry.Clear()
    End Sub

    ''' <summary>
    ''' Inserts a top-level item (ParentID 0, bChild 1, Syntax 2) with the same plain text in Notes
    ''' and NotesText. SCOPE_IDENTITY in the same batch returns the ID it was given, which
    ''' ExecuteScalar hands back.
    ''' </summary>
    Private Shared Function AddItem(ByVal table As String, ByVal title As String, ByVal code As String, ByVal notes As String, ByVal sort As Integer) As Integer
        Using command As New SqlCommand("INSERT INTO [Items" & table & "] (Description, Code, bChild, iSort, ParentID, Notes, NotesText, Syntax) VALUES (@d, @c, 1, @s, 0, @n, @n, 2);SELECT CAST(SCOPE_IDENTITY() AS int)", LibraryConfig.Connection)
            command.Parameters.AddWithValue("@d", title)
            command.Parameters.AddWithValue("@c", code)
            command.Parameters.AddWithValue("@s", sort)
            command.Parameters.AddWithValue("@n", notes)
            Return CInt(command.ExecuteScalar())
        End Using
    End Function

    Private Shared Function Sql(ByVal text As String, Optional ByVal a As Object = Nothing, Optional ByVal p As Byte() = Nothing) As Object
        Using command As New SqlCommand(text, LibraryConfig.Connection)
            If a IsNot Nothing Then command.Parameters.AddWithValue("@a", a)
            If p IsNot Nothing Then command.Parameters.Add("@p", SqlDbType.Image).Value = p
            Return command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Calls a non-public instance method of MainForm by name. The arguments must match its
    ''' parameter list, and an exception thrown inside arrives wrapped in a
    ''' TargetInvocationException.
    ''' </summary>
    Private Function Run(ByVal name As String, ParamArray args As Object()) As Object
        Return GetType(MainForm).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, args)
    End Function

    Private Function NodeOf(ByVal key As String) As TreeNode
        ' Looks the node up in the current document's collNodeKeys, which is keyed by item ID as a
        ' string; Import uses the key "0".
        Dim doc As CodeDocument = CType(GetType(MainForm).GetField("_currentItem", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), CodeDocument)
        Return CType(doc.collNodeKeys(key), TreeNode)
    End Function

    ' Selects the item in the tree with the Dependencies tab shown (its list needs a handle for
    ' its selection under Mono).
    Private Sub SelectItem(ByVal id As Integer)
        form.tvCodeItems.SelectedNode = NodeOf(CStr(id))
        ' The tab control gets its handle before its selected tab is set.
        Dim handle As IntPtr = form.tbContent.Handle
        form.tbContent.SelectedTab = form.tpDependencies
        handle = form.lvDependencies.Handle
        handle = form.PictureList.Handle
    End Sub

    ' Works the first open form that fits while the caller waits in ShowDialog or MessageBox.Show.
    Private Shared Function WhenFormOpens(ByVal fits As Func(Of Form, Boolean), ByVal act As Action(Of Form)) As Timer
        ' Polls every 50 ms. Tick runs on the UI thread, so it fires while the caller is blocked
        ' inside a modal loop that pumps messages. The caller disposes the returned timer with
        ' Using, which also stops it if no matching form ever opened.
        Dim t As New DialogAnswerer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               ' Only visible forms count; when several match, the first in
                               ' Application.OpenForms wins.
                               Dim open As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso fits(f))
                               If open Is Nothing Then Return
                               ' Stopped before act runs, so a form is answered once only, even
                               ' when act opens a modal box of its own and messages keep being
                               ' pumped.
                               t.Stop()
                               act(open)
                           End Sub
        t.Start()
        Return t
    End Function

    ' Answers the message box that opens next with the given button; its text goes to said.
    Private Shared Function AnswerMessageBox(ByVal answer As DialogResult, Optional ByVal said As List(Of String) = Nothing) As Timer
        ' The message box is matched by the name of its type. The collected text joins its
        ' controls' texts with the private msgbox_text field; when that field is absent, ?. gives
        ' Nothing and CStr turns it into an empty string.
        Return WhenFormOpens(Function(f) f.GetType().Name = "MessageBoxForm",
                             Sub(f)
                                 If said IsNot Nothing Then said.Add(String.Join(" ", f.Controls.Cast(Of Control)().Select(Function(c) c.Text)) & " " & CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(f)))
                                 ' Setting DialogResult on a modal form closes it, and ShowDialog
                                 ' returns that value to the code under test.
                                 f.DialogResult = answer
                             End Sub)
    End Function

    Private Shared Function Titles(ByVal list As ListView) As String()
        Return list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
    End Function

    ''' <summary>
    ''' Reads the stored dependencies straight from the Depend table, not from the list on screen.
    ''' The rows come back in whatever order the server returns them.
    ''' </summary>
    Private Function Dependencies(ByVal id As Integer) As Integer()
        Dim found As New List(Of Integer)
        Using command As New SqlCommand("SELECT DepCodeID FROM [Depend" & library & "] WHERE CodeID = " & id, LibraryConfig.Connection)
            Using reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    found.Add(CInt(reader(0)))
                End While
            End Using
        End Using
        Return found.ToArray()
    End Function

    ''' <summary>
    ''' Depth-first, parent before children; it returns the first node whose text matches, or
    ''' Nothing when no node does.
    ''' </summary>
    Private Shared Function NodeNamed(ByVal nodes As TreeNodeCollection, ByVal text As String) As TreeNode
        For Each node As TreeNode In nodes
            If node.Text = text Then Return node
            Dim inner As TreeNode = NodeNamed(node.Nodes, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub DependencyTickedInTheDialogIsStoredAndListed()
        ' Item popup "Dependencies...": the checked copy of the tree previews the node's notes and
        ' picture, refuses the item itself and stores the ticked one on the toolbar's OK.
        SelectItem(alpha)
        ' ownChecked starts True, so the later assert that it is False shows the dialog itself
        ' undid the tick.
        Dim preview As String = Nothing, previewPicture As Boolean, ownChecked As Boolean = True
        Using WhenFormOpens(Function(f) TypeOf f Is DependencyForm,
                            Sub(f)
                                Dim dialog As DependencyForm = CType(f, DependencyForm)
                                Dim own As TreeNode = NodeNamed(dialog.tvDependencies.Nodes, "Alpha sort")
                                own.Checked = True
                                ownChecked = own.Checked
                                Dim other As TreeNode = NodeNamed(dialog.tvDependencies.Nodes, "Beta search")
                                ' Selecting the node is what fills the dialog's notes and picture
                                ' preview read on the next two lines.
                                dialog.tvDependencies.SelectedNode = other
                                preview = dialog.rtbNotesText.Text
                                previewPicture = dialog.PictureBox1.Image IsNot Nothing
                                other.Checked = True
                                ' The OK button is the first item of the first ToolStrip inside
                                ' the dialog's ReBar.
                                Dim bar As ToolStrip = dialog.Controls.OfType(Of UtilityLibrary.CommandBars.ReBar)().First().Controls.OfType(Of ToolStrip)().First()
                                bar.Items(0).PerformClick()
                            End Sub)
            ' AddDependencies blocks in the dialog's ShowDialog until the timer's action has
            ' pressed OK.
            Run("AddDependencies", form, EventArgs.Empty)
        End Using
        Assert.False(ownChecked)
        Assert.Equal("Binary search notes: halve the interval", preview)
        Assert.True(previewPicture)
        Assert.Equal(New Integer() {beta}, Dependencies(alpha))
        Assert.Equal(New String() {"Beta search"}, Titles(form.lvDependencies))
    End Sub

    <Fact>
    Public Sub DependencyListLeavesOutItemsThatNoLongerExist()
        ' LoadDependencyList joins Depend to Items, so a dependency on a deleted item is not shown.
        Sql("INSERT INTO [Depend" & library & "] (CodeID, DepCodeID) VALUES (@a, " & beta & ")", alpha)
        ' 99999 is an ID with no item row behind it.
        Sql("INSERT INTO [Depend" & library & "] (CodeID, DepCodeID) VALUES (@a, 99999)", alpha)
        SelectItem(alpha)
        ' Called here with the item ID, and at the next tests with an empty string after
        ' SelectItem; both give the same list in these tests.
        Run("LoadDependencyList", CStr(alpha))
        Assert.Equal(New String() {"Beta search"}, Titles(form.lvDependencies))
    End Sub

    <Fact>
    Public Sub DependencyDeletedFromThePopupIsRemovedAfterYes()
        Sql("INSERT INTO [Depend" & library & "] (CodeID, DepCodeID) VALUES (@a, " & beta & ")", alpha)
        SelectItem(alpha)
        Run("LoadDependencyList", "")
        ' The selected row is the dependency the popup's Delete removes, confirmed by Yes.
        form.lvDependencies.Items(0).Selected = True
        Using AnswerMessageBox(DialogResult.Yes)
            Run("OnDeleteDependencyClick", form, EventArgs.Empty)
        End Using
        Assert.Empty(Dependencies(alpha))
        Assert.Empty(form.lvDependencies.Items)
    End Sub

    <Fact>
    Public Sub DependencyPreviewShowsItsNotesAndPicturesAndEnterJumpsToIt()
        Sql("INSERT INTO [Depend" & library & "] (CodeID, DepCodeID) VALUES (@a, " & beta & ")", alpha)
        SelectItem(alpha)
        Run("LoadDependencyList", "")
        ' An arrow key with no dependency selected shows nothing and goes on.
        Run("HandleDependencyKeyDown", form.lvDependencies, New KeyEventArgs(Keys.Down))
        Dim item As ListViewItem = form.lvDependencies.Items(0)
        item.Selected = True
        ' The click point lies 2 pixels inside the row's bounds, so the double click lands on that
        ' row.
        Run("OnDependencyDoubleClick", form.lvDependencies, New MouseEventArgs(MouseButtons.Left, 2, item.Bounds.X + 2, item.Bounds.Y + 2, 0))
        Assert.Equal("Binary search notes: halve the interval", form.rtbNotesText.Text)
        Assert.Equal(New String() {"pic2.png"}, Titles(form.PictureList))
        ' Moves the tree selection to the item the selected dependency names.
        Run("SelectCodeFromDependency", form.lvDependencies, EventArgs.Empty)
        Assert.Equal("Beta search", form.tvCodeItems.SelectedNode.Text)
        ' Enter in the focused list with nothing selected stays where it is.
        item.Selected = False
        ' Focus returns True only for a control on a shown form, so the list is moved onto a
        ' visible host. Disposing host also disposes the list, so it cannot be used again after
        ' this block.
        Using host As New Form()
            host.Controls.Add(form.lvDependencies)
            host.Show()
            Assert.True(form.lvDependencies.Focus())
            Run("OnDependencyKeyUp", form.lvDependencies, New KeyEventArgs(Keys.Enter))
        End Using
        Assert.Equal("Beta search", form.tvCodeItems.SelectedNode.Text)
    End Sub

    <Fact>
    Public Sub QuickSearchFindsTitlesAndNotesInEveryOpenLibrary()
        ' A second library; OpenDatabase with False is expected to add it beside the first, since
        ' the search must find items in both.
        CreateLibrary("K" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Dim other As String = LibraryConfig.ConnectionPrefix
        AddItem(other, "Interval tree", "", "", 1)
        form.OpenDatabase(other, False)
        ' The term has spaces around it. It is expected to match in any case: beta through its
        ' notes "halve the interval", and "Interval tree" through its title. Alpha has neither.
        form.tcbSearch.Text = " interval "
        Run("OnSearchKeyDown", form.tcbSearch, New KeyEventArgs(Keys.Return))
        ' Sorted first, because the order of hits across the two libraries is not part of what is
        ' checked.
        Assert.Equal(New String() {"Beta search", "Interval tree"}, Titles(form.lvSearch).OrderBy(Function(t) t).ToArray())
        ' A term with no hit leaves the list empty.
        form.tcbSearch.Text = "zzqq"
        Run("OnSearchKeyDown", form.tcbSearch, New KeyEventArgs(Keys.Return))
        Assert.Empty(form.lvSearch.Items)
        ' The history keeps the trimmed, lower-case term of the first search.
        Assert.Contains("interval", form.tcbSearch.Items.Cast(Of Object)().Select(Function(o) o.ToString()))
    End Sub

    <Fact>
    Public Sub AutocompleteKeepsProposingWhileTheUserTypesOverTheProposal()
        form.tcbSearch.Items.Add("halve")
        form.tcbSearch.Text = ""
        Run("NormalizeSearchText", form.tcbSearch, EventArgs.Empty)
        form.tcbSearch.Text = "h"
        Run("NormalizeSearchText", form.tcbSearch, EventArgs.Empty)
        Assert.Equal("halve", form.tcbSearch.Text)
        ' The next key replaces the selected proposal; it is proposed again.
        form.tcbSearch.Text = "ha"
        ' The same text "ha" is set from the same "halve" here and at the next step, yet the
        ' results differ, so the handler goes by what it recorded on earlier calls, not by the
        ' text alone.
        Run("NormalizeSearchText", form.tcbSearch, EventArgs.Empty)
        Assert.Equal("halve", form.tcbSearch.Text)
        ' Backspace over the proposal leaves the typed part.
        form.tcbSearch.Text = "ha"
        Run("NormalizeSearchText", form.tcbSearch, EventArgs.Empty)
        Assert.Equal("ha", form.tcbSearch.Text)
    End Sub

    ' Runs the advanced search (toolbar "Search...") with the options set by the user in SearchForm.
    Private Sub AdvancedSearch(ByVal term As String, ByVal setOptions As Action(Of SearchForm))
        form.tcbSearch.Text = term
        ' The term is put into the main search box first; InitializeSearch then opens SearchForm,
        ' and the timer sets its options and presses Find.
        Using WhenFormOpens(Function(f) TypeOf f Is SearchForm,
                            Sub(f)
                                Dim dialog As SearchForm = CType(f, SearchForm)
                                setOptions(dialog)
                                dialog.btnFind.PerformClick()
                            End Sub)
            Run("InitializeSearch", form, EventArgs.Empty)
        End Using
    End Sub

    <Fact>
    Public Sub AdvancedSearchHonoursCodeWebWholeWordAndCreatedDates()
        AdvancedSearch("QuickSort", Sub(d)
                                        d.cbNotes.Checked = False
                                        d.cbWeb.Checked = False
                                        d.cbCode.Checked = True
                                        d.cbWhole.Checked = True
                                        d.cbCreate.Checked = False
                                    End Sub)
        Assert.Equal(New String() {"Alpha sort"}, Titles(form.lvSearch))
        ' Created yesterday only: today's items are left out.
        AdvancedSearch("QuickSort", Sub(d)
                                        d.cbCreate.Checked = True
                                        ' A created interval of yesterday to yesterday. Both items
                                        ' were inserted today in the constructor, so neither
                                        ' qualifies.
                                        d.DateTimePicker1.Value = Today.AddDays(-1)
                                        d.DateTimePicker2.Value = Today.AddDays(-1)
                                    End Sub)
        Assert.Empty(form.lvSearch.Items)
        ' Whole word: "Sort" is no word of "QuickSort(...)".
        AdvancedSearch("Sort", Sub(d)
                                   d.cbCreate.Checked = False
                                   d.cbWhole.Checked = True
                               End Sub)
        ' "Alpha sort" still matches because its title holds "sort" as a separate word.
        Assert.Equal(New String() {"Alpha sort"}, Titles(form.lvSearch))
        AdvancedSearch("QSort", Sub(d) d.cbWhole.Checked = True)
        Assert.Empty(form.lvSearch.Items)
        ' Web: the text of the stored page.
        AdvancedSearch("stored web", Sub(d)
                                         d.cbWhole.Checked = False
                                         d.cbCode.Checked = False
                                         d.cbWeb.Checked = True
                                     End Sub)
        Assert.Equal(New String() {"Alpha sort"}, Titles(form.lvSearch))
        AdvancedSearch("stored web", Sub(d) d.cbWeb.Checked = False)
        Assert.Empty(form.lvSearch.Items)
    End Sub

    <Fact>
    Public Sub EnterInTheSearchDialogSearchesAgainAfterAnInvalidInterval()
        ' Rows are only created today, so the interval from today to yesterday ends before it
        ' starts, and the first Enter must be refused with a message.
        form.tcbSearch.Text = "QuickSort"
        Dim said As New List(Of String)
        ' Both timers run together. The message box opens inside the dialog timer's action, while
        ' Enter is being handled. Because the box timer stops after its first answer, exactly one
        ' message is collected.
        Using box As Timer = AnswerMessageBox(DialogResult.OK, said), dialogTimer As Timer = WhenFormOpens(Function(f) TypeOf f Is SearchForm,
                            Sub(f)
                                Dim dialog As SearchForm = CType(f, SearchForm)
                                dialog.cbCreate.Checked = True
                                dialog.DateTimePicker1.Value = Today
                                dialog.DateTimePicker2.Value = Today.AddDays(-1)
                                Invoke(dialog, "tcbSearch_KeyDown", dialog.tcbSearch, New KeyEventArgs(Keys.Enter))
                                ' The interval put right, Enter searches.
                                dialog.DateTimePicker1.Value = Today
                                dialog.DateTimePicker2.Value = Today
                                Invoke(dialog, "tcbSearch_KeyDown", dialog.tcbSearch, New KeyEventArgs(Keys.Enter))
                                ' Closed here only if the second search left the dialog open, so
                                ' that InitializeSearch can return.
                                If dialog.Visible Then dialog.Close()
                            End Sub)
            Run("InitializeSearch", form, EventArgs.Empty)
        End Using
        Assert.Contains("not valid", said.Single())
        Assert.Equal(New String() {"Alpha sort"}, Titles(form.lvSearch))
    End Sub

    <Fact>
    Public Sub BookmarksAreAddedListedOpenedAndDeleted()
        ' Delete-all-bookmarks is the tenth command of the second top menu; it starts disabled
        ' while no item is bookmarked.
        Dim deleteAll As Crownwood.Magic.Menus.MenuCommand = form._menuControl.MenuCommands(1).MenuCommands(9)
        Assert.False(deleteAll.Enabled)
        SelectItem(beta)
        Run("AddBookmark", form, EventArgs.Empty)
        Assert.True(CBool(Sql("SELECT Bookmark FROM [Items" & library & "] WHERE ID = @a", beta)))
        Assert.True(deleteAll.Enabled)
        ' A second bookmark on the same item is refused with a message.
        Dim said As New List(Of String)
        Using AnswerMessageBox(DialogResult.OK, said)
            Run("AddBookmark", form, EventArgs.Empty)
        End Using
        Assert.Contains("already present", said.Single())
        SelectItem(alpha)
        Run("AddBookmark", form, EventArgs.Empty)

        ' Listed again when the library is opened.
        form.OpenDatabase(library, True)
        Assert.Equal(New String() {"Alpha sort", "Beta search"}, Titles(form.lvBookmarks))
        Dim handle As IntPtr = form.lvBookmarks.Handle
        ' Row 1 is Beta search; it stays selected when the next library is opened, and it is the
        ' one DeleteBookmarkClick removes.
        form.lvBookmarks.Items(1).Selected = True
        Run("SelectTreeNode", form.lvBookmarks, EventArgs.Empty)
        Assert.Equal("Beta search", form.tvCodeItems.SelectedNode.Text)

        ' Delete one, then delete all, with another library current: each in its own library.
        CreateLibrary("J" & Guid.NewGuid().ToString("N").Substring(0, 8))
        form.OpenDatabase(LibraryConfig.ConnectionPrefix, True)
        Using AnswerMessageBox(DialogResult.Yes)
            Run("DeleteBookmarkClick", form, EventArgs.Empty)
        End Using
        Assert.Equal(New String() {"Alpha sort"}, Titles(form.lvBookmarks))
        Assert.False(CBool(Sql("SELECT Bookmark FROM [Items" & library & "] WHERE ID = @a", beta)))
        Using AnswerMessageBox(DialogResult.Yes)
            Run("DeleteAllBookmarksClick", form, EventArgs.Empty)
        End Using
        Assert.Empty(form.lvBookmarks.Items)
        Assert.Equal(0, CInt(Sql("SELECT COUNT(*) FROM [Items" & library & "] WHERE Bookmark = 1")))
    End Sub

    ' Item popup "Export...": the ExportDialog answered with a folder and a format.
    Private Sub Export(ByVal folder As String, ByVal html As Boolean)
        Using WhenFormOpens(Function(f) TypeOf f Is ExportDialog,
                            Sub(f)
                                Dim dialog As ExportDialog = CType(f, ExportDialog)
                                dialog.txtPath.Text = folder
                                ' Both radio buttons are set explicitly, so the chosen format does
                                ' not depend on the dialog's default.
                                dialog.rbHTML.Checked = html
                                dialog.rbXML.Checked = Not html
                                dialog.btnOK.PerformClick()
                            End Sub)
            Run("ExportTree", form, EventArgs.Empty)
        End Using
    End Sub

    <Fact>
    Public Sub HtmlExportCarriesPicturesWebPageAndDependencies()
        Sql("INSERT INTO [Depend" & library & "] (CodeID, DepCodeID) VALUES (@a, " & beta & ")", alpha)
        Sql("INSERT INTO [Pics" & library & "] (CodeID, Description, [FILE]) VALUES (@a, 'pic1.png', @p)", alpha, picture)
        SelectItem(alpha)
        Dim folder As String = Path.Combine(Path.GetTempPath(), library & "-html")
        Export(folder, True)
        ' The page is named prefix-ID-title, with the space of "Alpha sort" written as an
        ' underscore.
        Dim page As String = Path.Combine(folder, library & "-" & alpha & "-Alpha_sort.htm")
        ' ChangeExtension with Nothing drops ".htm", so the side folder is the page path plus
        ' "_files".
        Dim files As String = Path.ChangeExtension(page, Nothing) & "_files"
        Dim text As String = File.ReadAllText(page)
        Assert.Contains("Sub QuickSort(a() As Integer)", text)
        Assert.Contains("Beta search", text)
        Assert.Contains("halve the interval", text)
        ' The name may carry a prefix; pic1 is alpha's own picture, pic2 comes from the
        ' dependency, and the .mht comes from alpha's stored web page.
        Assert.Equal(picture, File.ReadAllBytes(Directory.GetFiles(files, "*pic1.png").Single()))
        Assert.Single(Directory.GetFiles(files, "*pic2.png"))
        Assert.Single(Directory.GetFiles(files, "*.mht"))
    End Sub

    ' Library popup "Import...": the file name typed into the open dialog, then Open.
    Private Sub Import(ByVal fileName As String, Optional ByVal said As List(Of String) = Nothing)
        ' Key "0" is the node selected before the library popup's Import runs.
        form.tvCodeItems.SelectedNode = NodeOf("0")
        ' The open dialog is matched by its type's full name, which contains the nested DialogForm
        ' of CommonDialog.
        Using dialog As Timer = WhenFormOpens(Function(f) f.GetType().FullName.Contains("CommonDialog+DialogForm"),
                            Sub(f)
                                Dim parts As List(Of Control) = AllControls(f)
                                ' The first editable combo box (DropDown style) is the file name
                                ' field.
                                parts.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                                ' "&" is stripped because it marks the accelerator letter in the
                                ' button text.
                                parts.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Open").PerformClick()
                            End Sub), box As Timer = AnswerMessageBox(DialogResult.OK, said)
            ' The box timer answers the refusal of a file that is no export; an import that shows
            ' no message just leaves it unused until disposed.
            Run("ImportFiles", form, EventArgs.Empty)
        End Using
    End Sub

    ''' <summary>
    ''' Every descendant of parent, depth-first, with parent itself left out.
    ''' </summary>
    Private Shared Function AllControls(ByVal parent As Control) As List(Of Control)
        Dim all As New List(Of Control)
        For Each c As Control In parent.Controls
            all.Add(c)
            all.AddRange(AllControls(c))
        Next
        Return all
    End Function

    <Fact>
    Public Sub XmlExportImportsBackAsANewItemAndAFileThatIsNoExportIsRefused()
        SelectItem(alpha)
        Dim folder As String = Path.Combine(Path.GetTempPath(), library & "-xml")
        Export(folder, False)
        Dim exported As String = Path.Combine(folder, library & "-" & alpha & "-Alpha_sort.xml")
        ' Alpha's stored web page bytes are embedded in the XML as Base64.
        Assert.Contains(Convert.ToBase64String(picture), File.ReadAllText(exported))

        Dim notExport As String = Path.Combine(folder, "recipe.xml")
        File.WriteAllText(notExport, "<?xml version=""1.0""?><recipe><name>soup</name></recipe>")
        Dim said As New List(Of String)
        Import(notExport, said)
        Assert.Single(said)
        ' Still only alpha and beta, so the refused file added no item.
        Assert.Equal(2, CInt(Sql("SELECT COUNT(*) FROM [Items" & library & "]")))

        Import(exported)
        ' IDs come from an identity column and grow, so MAX(ID) is the item the import just added.
        Dim copy As Integer = CInt(Sql("SELECT MAX(ID) FROM [Items" & library & "]"))
        Assert.NotEqual(beta, copy)
        Assert.Equal("Alpha sort", form.tvCodeItems.SelectedNode.Text)
        Assert.Equal(CStr(copy), CStr(form.tvCodeItems.SelectedNode.Tag))
        ' The imported copy has its own Web row, carrying the same bytes as alpha's.
        Assert.Equal(picture, CType(Sql("SELECT [File] FROM [Web" & library & "] WHERE CodeID = @a", copy), Byte()))
    End Sub

End Class
