Imports System.Data.SqlClient

' Libraries and tree items as the user reaches them, on the SQL Server stand-in:
' NewTableForm's Enter key, MainForm.OpenDatabase, selecting an item, the Window menu and the
' tab's close button.
Public Class JobsLibrariesTests
    Implements IDisposable

    ''' <summary>
    ''' The MainForm under test; xUnit builds a new instance of this class for each test, so every
    ''' test starts from a fresh form, and Dispose releases it.
    ''' </summary>
    Private ReadOnly form As New MainForm()

    Public Sub New()
        OpenCodeLib()
        GetType(MainForm).GetMethod("InitializeMainView", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, Nothing)
        ' Reading Handle forces the form's window to be created; the value itself is not kept.
        Dim handle As IntPtr = form.Handle
        ' Root node that OpenDatabase puts library nodes under: tests reach a library as
        ' Nodes(0).Nodes(i) and its items one level deeper, and Close All is checked by this node
        ' having no children left.
        form.tvCodeItems.Nodes.Add("Code Library")
    End Sub

    ''' <summary>
    ''' Closes leftover WaitForms, working on a copied list because closing a form changes
    ''' Application.OpenForms. NodeRegistry is Shared on MainForm, so it outlives the form and is
    ''' cleared here; otherwise libraries from one test would still be registered in the next.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.OfType(Of WaitForm)().ToList()
            f.Close()
        Next
        MainForm.NodeRegistry.Clear()
        form.Dispose()
    End Sub

    ''' <summary>
    ''' Only non-public instance methods are found; GetMethod by name alone throws if the name is
    ''' overloaded. Exceptions from the called handler arrive wrapped in a
    ''' TargetInvocationException.
    ''' </summary>
    Private Function Run(ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return GetType(MainForm).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, args)
    End Function

    ''' <summary>
    ''' Finds the field whether public or not and casts it to T with CType; a misspelt name leaves
    ''' GetField returning Nothing, and GetValue then fails.
    ''' </summary>
    Private Function Field(Of T)(ByVal name As String) As T
        Return CType(GetType(MainForm).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Public).GetValue(form), T)
    End Function

    ''' <summary>
    ''' Runs on the shared LibraryConfig.Connection. It returns Nothing when the query yields no
    ''' row, which lets tests tell a missing CodeTable row (Assert.Null/NotNull) from a present one.
    ''' </summary>
    Private Shared Function Scalar(ByVal sql As String) As Object
        Using command As New SqlCommand(sql, LibraryConfig.Connection)
            Return command.ExecuteScalar()
        End Using
    End Function

    ' Enter in the name box runs OK (TextBox1_KeyUp, wired with Handles).
    Private Shared Function PressEnter(ByVal name As String) As String
        ' The dialog is never shown; only its handler runs, and the name it settles on is read
        ' back from dbName before the dialog is disposed.
        Using dialog As New NewTableForm
            dialog.TextBox1.Text = name
            ' OnKeyUp is protected on Control, so it is reached by reflection. Raising it fires
            ' KeyUp on the text box exactly as a released key would.
            GetType(Control).GetMethod("OnKeyUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dialog.TextBox1, New Object() {New KeyEventArgs(Keys.Enter)})
            Return dialog.dbName
        End Using
    End Function

    ''' <summary>
    ''' "N" formats the Guid as 32 hex digits without hyphens. Eight of them give names such as
    ''' J3f9a0c12: letters and digits only, so they can be pasted into table names and SQL literals.
    ''' They are also distinct between tests sharing one database.
    ''' </summary>
    Private Shared Function NewName() As String
        Return "J" & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    <Fact>
    Public Sub EnterInTheNameBoxCreatesTheLibrary()
        Dim name As String = NewName()
        Assert.Equal(name, PressEnter(name))
        ' Scalar gives Nothing when CodeTable has no row for the name, so NotNull proves the row
        ' was written.
        Assert.NotNull(Scalar("SELECT bCheck FROM [CodeTable] WHERE TableName = '" & name & "'"))
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM [Depend" & name & "]")))
    End Sub

    <Fact>
    Public Sub ABlankNameCreatesNothing()
        ' The row count before and after shows that a name of blanks adds no CodeTable row at all.
        Dim count As Integer = CInt(Scalar("SELECT COUNT(*) FROM [CodeTable]"))
        Assert.True(String.IsNullOrEmpty(PressEnter("   ")))
        Assert.Equal(count, CInt(Scalar("SELECT COUNT(*) FROM [CodeTable]")))
    End Sub

    <Fact>
    Public Sub OpeningALibraryShowsItsItemsAndSelectingOneShowsItsCode()
        Dim name As String = NewName()
        CreateLibrary(name)
        ' SCOPE_IDENTITY returns the new row's ID. It becomes the child's ParentID, which is how
        ' the tree later nests Quick sort under Sort routines.
        Dim parentId As Integer = CInt(Scalar("INSERT INTO [Items" & name & "] (Description, Code, bChild, iSort, ParentID) VALUES ('Sort routines', '', 0, 1, 0);SELECT CAST(SCOPE_IDENTITY() AS int)"))
        Scalar("INSERT INTO [Items" & name & "] (Description, Code, bChild, iSort, ParentID) VALUES ('Quick sort', 'qsort(a)', 1, 2, " & parentId & ")")

        Run("OpenDatabase", name, True)

        Dim library As TreeNode = form.tvCodeItems.Nodes(0).Nodes(0)
        Assert.Equal(name, library.Text)
        Assert.Equal("Sort routines", library.Nodes(0).Text)
        Dim item As TreeNode = library.Nodes(0).Nodes(0)
        Assert.Equal("Quick sort", item.Text)
        ' Setting SelectedNode runs the form's selection handling at once, so the item's Code is
        ' already in tacCode when the next line reads it.
        form.tvCodeItems.SelectedNode = item
        Assert.Equal("qsort(a)", form.tacCode.Text)
    End Sub

    ' Copy Here on the Move/Copy popup, with date and time separators other than "/" and ":".
    <Fact>
    Public Sub CopyToAnotherLibraryKeepsTheAttachedFilesDate()
        Dim source As String = NewName()
        Dim target As String = NewName()
        CreateLibrary(source)
        CreateLibrary(target)
        Dim id As Integer = CInt(Scalar("INSERT INTO [Items" & source & "] (Description, Code, bChild, iSort, ParentID) VALUES ('Quick sort', 'qsort(a)', 1, 1, 0);SELECT CAST(SCOPE_IDENTITY() AS int)"))
        ' The file's date is fixed, written as an unambiguous ISO string, so the copy can be
        ' compared to an exact DateTime.
        Scalar("INSERT INTO [Files" & source & "] (CodeID, Description, [FILE], OrigDateTime, [Size]) VALUES (" & id & ", 'a.txt', 0x41, '2021-03-04 05:06:07', 1)")
        Run("OpenDatabase", source, True)
        Run("OpenDatabase", target, True)
        Dim libraries As List(Of TreeNode) = form.tvCodeItems.Nodes(0).Nodes.Cast(Of TreeNode)().ToList()
        Dim item As TreeNode = libraries.First(Function(n) n.Text = source).Nodes(0)
        Dim targetLibrary As TreeNode = libraries.First(Function(n) n.Text = target)
        ' InvariantCulture is read-only; its clone can be changed. With both separators "." a date
        ' formats as 03.04.2021 05.06.07 instead of 03/04/2021 05:06:07.
        Dim culture As Globalization.CultureInfo = CType(Globalization.CultureInfo.InvariantCulture.Clone(), Globalization.CultureInfo)
        culture.DateTimeFormat.DateSeparator = "."
        culture.DateTimeFormat.TimeSeparator = "."
        ' CopyNodes reads the source through a pooled connection; the pool may still hold the failed open from the start.
        SqlConnection.ClearAllPools()
        Dim before As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' The culture is set on the test thread, where CopyNodes and the form run. It is restored
        ' in Finally so later tests on this thread see the usual culture.
        Threading.Thread.CurrentThread.CurrentCulture = culture
        Try
            ' The popup and any dialogs CopyNodes opens are handled from timer ticks, which run
            ' while CopyNodes waits for them. Both timers are disposed at End Using, after
            ' CopyNodes returns.
            Using popup As Timer = MainViewTests.WhenPopupOpens(Sub(strip)
                                                                   strip.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = "Copy Here").PerformClick()
                                                                   strip.Close()
                                                               End Sub), answer As Timer = Answerer(AddressOf AnswerLoginAndMessages)
                Run("CopyNodes", item, targetLibrary)
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = before
        End Try
        Assert.Equal(New String() {"Quick sort"}, targetLibrary.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
        ' The copied file must carry 2021-03-04 05:06:07 exactly, even though the current culture
        ' formats it with "." separators.
        Assert.Equal(New DateTime(2021, 3, 4, 5, 6, 7), CDate(Scalar("SELECT OrigDateTime FROM [Files" & target & "]")))
    End Sub

    <Fact>
    Public Sub WindowMenuSwitchesAndTheTabCloseButtonClosesTheLibrary()
        Dim first As String = NewName()
        Dim second As String = NewName()
        CreateLibrary(first)
        CreateLibrary(second)
        Run("OpenDatabase", first, True)
        Run("OpenDatabase", second, True)

        ' Index 4 of the main menu is taken as the Window menu. Its entries are found by text,
        ' each bearing a library's name.
        Dim window As Crownwood.Magic.Menus.MenuCommand = Field(Of Crownwood.Magic.Menus.MenuControl)("_menuControl").MenuCommands(4)
        Dim entry As Crownwood.Magic.Menus.MenuCommand = window.MenuCommands.Cast(Of Crownwood.Magic.Menus.MenuCommand)().First(Function(c) c.Text = first)
        ' Clicking the first library's entry must make it current: its name becomes
        ' ConnectionPrefix and its node is selected.
        entry.OnClick(EventArgs.Empty)
        Assert.Equal(first, LibraryConfig.ConnectionPrefix)
        Assert.Equal(first, form.tvCodeItems.SelectedNode.Text)

        ' Closes the current library, which the Window menu just made the first one. Its node
        ' leaves NodeRegistry, one tab page remains, and its bCheck flag in CodeTable is cleared.
        Run("CloseLibraryClick", form, EventArgs.Empty)
        Assert.False(MainForm.NodeRegistry.Contains(first))
        Assert.Equal(1, form.tbRoot.TabPages.Count)
        Assert.False(CBool(Scalar("SELECT bCheck FROM [CodeTable] WHERE TableName = '" & first & "'")))
    End Sub

    ' After the start no library is current; Close All still closes every open one.
    <Fact>
    Public Sub CloseAllClosesLibrariesOpenedAtTheStart()
        Dim first As String = NewName()
        Dim second As String = NewName()
        CreateLibrary(first)
        CreateLibrary(second)
        ' Opening with False, as at the start, leaves the library not current. Clearing
        ' ConnectionPrefix then leaves no library current at all.
        Run("OpenDatabase", first, False)
        Run("OpenDatabase", second, False)
        LibraryConfig.ConnectionPrefix = ""

        Run("CloseAllDocuments", form, EventArgs.Empty)

        Assert.Equal(0, MainForm.NodeRegistry.Count)
        Assert.Equal(0, form.tvCodeItems.Nodes(0).Nodes.Count)
    End Sub

    ' The Properties dialog renames through ApplyNodeLabel with no label edit open in the tree.
    <Fact>
    Public Sub RenameWithoutAnOpenLabelEditUpdatesTheItem()
        Dim name As String = NewName()
        CreateLibrary(name)
        Dim id As Integer = CInt(Scalar("INSERT INTO [Items" & name & "] (Description, Code, bChild, iSort, ParentID) VALUES ('Bubble sort', '', 1, 1, 0);SELECT CAST(SCOPE_IDENTITY() AS int)"))
        Run("OpenDatabase", name, True)
        Dim item As TreeNode = form.tvCodeItems.Nodes(0).Nodes(0).Nodes(0)
        form.tvCodeItems.SelectedNode = item

        ' The first argument False stands for no label edit being open. The new text must still
        ' reach the Description column of the item's row.
        Run("ApplyNodeLabel", False, "Bubble sort (slow)", New NodeLabelEditEventArgs(item))

        Assert.Equal("Bubble sort (slow)", Scalar("SELECT Description FROM [Items" & name & "] WHERE ID = " & id).ToString())
    End Sub

    ' Tools > Default Syntax... works on the current library: after the start, with libraries open
    ' but none current, it is not offered.
    <Fact>
    Public Sub DefaultSyntaxIsOfferedOnlyWithALibraryCurrent()
        ' Tools is menu index 3, and Default Syntax... its entry 7. IsEnabled is set so that only
        ' the current library decides the outcome.
        Dim command As Crownwood.Magic.Menus.MenuCommand = Field(Of Crownwood.Magic.Menus.MenuControl)("_menuControl").MenuCommands(3).MenuCommands(7)
        LibraryConfig.IsEnabled = True
        Dim name As String = NewName()
        CreateLibrary(name)
        Run("OpenDatabase", name, False)
        ' OnUpdate recomputes Enabled, as the menu does before it is shown.
        command.OnUpdate(EventArgs.Empty)
        Assert.False(command.Enabled)
        Run("OpenDatabase", name, True)
        command.OnUpdate(EventArgs.Empty)
        Assert.True(command.Enabled)
    End Sub

    ' Library popup > Properties...: the name (its tables' suffix) is shown, not offered for a rename.
    <Fact>
    Public Sub ALibrarysPropertiesShowItsNameReadOnly()
        Dim name As String = NewName()
        CreateLibrary(name)
        Run("OpenDatabase", name, True)
        ' The handler reads the form's SelectedNode field, so it is given the node the tree has
        ' selected after the open.
        SetField(form, "SelectedNode", form.tvCodeItems.SelectedNode)
        Dim nameReadOnly As Boolean
        ' Forms other than the properties dialog are ignored. The dialog's ReadOnly state is
        ' recorded and OK is clicked to close it.
        Using Answerer(Sub(f)
                           Dim dialog = TryCast(f, FilePropertiesForm)
                           If dialog Is Nothing Then Return
                           nameReadOnly = dialog.txtName.ReadOnly
                           dialog.btnOK.PerformClick()
                       End Sub)
            Run("EditItemPropertiesClick", form, EventArgs.Empty)
        End Using
        Assert.True(nameReadOnly)
    End Sub

    ' Root popup > Properties...: the size sp_helpdb gives; when it cannot be asked (the
    ' connection is closed) the error is shown and the dialog still opens.
    <Fact>
    Public Sub DatabasePropertiesShowTheSizeOrSayWhyNot()
        form.tvCodeItems.SelectedNode = form.tvCodeItems.Nodes(0)
        SetField(form, "SelectedNode", form.tvCodeItems.Nodes(0))
        Dim sizes As New List(Of String)
        Dim messages As Integer
        Using Answerer(Sub(f)
                           ' A dialog that already has a result is skipped, so a form seen on
                           ' several ticks is counted once. Message boxes are recognized by their
                           ' type name.
                           If f.DialogResult <> DialogResult.None Then Return
                           If f.GetType().FullName.Contains("MessageBox") Then messages += 1
                           If TypeOf f Is DatabasePropertiesDialog Then sizes.Add(CType(f, DatabasePropertiesDialog).lblSize.Text)
                           f.DialogResult = DialogResult.OK
                       End Sub)
            Run("ShowDatabasePropertiesClick", form, EventArgs.Empty)
            ' With the shared connection closed, sp_helpdb cannot run. The second dialog then
            ' shows a size in bytes, and exactly one message appears.
            LibraryConfig.Connection.Close()
            Try
                Run("ShowDatabasePropertiesClick", form, EventArgs.Empty)
            Finally
                ' Reopened in Finally, so the following tests find the shared connection open.
                LibraryConfig.Connection.Open()
            End Try
        End Using
        Assert.Equal(2, sizes.Count)
        Assert.EndsWith(" MB", sizes(0))
        Assert.Contains(" bytes (", sizes(1))
        Assert.Equal(1, messages)
    End Sub

    ' Library popup > Delete, answered Yes: the library's CodeTable row and its page files go;
    ' the pages of a library whose name starts with this one's and a hyphen stay.
    <Fact>
    Public Sub DeletingALibraryRemovesItsRowAndOnlyItsPages()
        Dim name As String = NewName()
        ' A library named name-Old makes its page file also start with name and a hyphen; that
        ' file must survive deleting name.
        CreateLibrary(name & "-Old")
        CreateLibrary(name)
        Run("OpenDatabase", name, True)
        Dim pages As String = Field(Of String)("BasePath")
        File.WriteAllText(pages & name & "-1-Sort.mht", "")
        File.WriteAllText(pages & name & "-Old-2-Sort.mht", "")
        Using Answerer(Sub(f) If f.Modal Then f.DialogResult = DialogResult.Yes)
            Run("DeleteSelectedNode", form, EventArgs.Empty)
        End Using
        Assert.False(File.Exists(pages & name & "-1-Sort.mht"))
        Assert.True(File.Exists(pages & name & "-Old-2-Sort.mht"))
        Assert.Null(Scalar("SELECT bCheck FROM [CodeTable] WHERE TableName = '" & name & "'"))
        ' The name-Old library is not deleted, so its page file is removed here by hand.
        File.Delete(pages & name & "-Old-2-Sort.mht")
    End Sub

    ' File > Open, Recent: the ten libraries opened last, the newest first.
    <Fact>
    Public Sub ThePickersRecentListStartsWithTheLibraryOpenedLast()
        Dim name As String = NewName()
        CreateLibrary(name)
        ' An old LastOpenTime means only OpenDatabase's own update can put this library first in
        ' the Recent list.
        Scalar("UPDATE [CodeTable] SET LastOpenTime = '2000-01-01' WHERE TableName = '" & name & "'")
        Run("OpenDatabase", name, True)

        Using picker As New ItemPickerDialog
            picker.rbRecent.Checked = True
            ' The Recent list holds at most ten libraries, and at least the one just opened.
            Assert.InRange(picker.ListView1.Items.Count, 1, 10)
            Assert.Equal(name, picker.ListView1.Items(0).Text)
        End Using
    End Sub

End Class
