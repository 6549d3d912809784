Imports System.Data.SqlClient
Imports System.Net
Imports System.Windows.Forms

' Connection profiles, reconnect and log off with the menus following the rights,
' users, one's own password, options, backup at start, layout and state, tray, help download,
' about, bug report and external tools, each through the program's own forms and handlers.
Public Class JobsSessionTests

    ''' <summary>
    ''' Opens its own connection to the named database for one scalar query and closes it on return,
    ''' so the value is read before the Using block ends. ExecuteScalar gives the first column of
    ''' the first row, or Nothing when no row matches.
    ''' </summary>
    Private Shared Function Scalar(ByVal db As String, ByVal sql As String) As Object
        Using conn = Connect(db)
            Return New SqlCommand(sql, conn).ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' A message box is recognised only by its runtime type name, because the tests get just the
    ''' Form that was shown. Any form whose full type name contains "MessageBox" counts.
    ''' </summary>
    Private Shared Function IsMessageBox(ByVal f As Form) As Boolean
        Return f.GetType().FullName.Contains("MessageBox")
    End Function

    ' The config copy with the test profile, loaded as Startup loads it.
    Private Shared Sub LoadTestConfig()
        ' UseTestProfile runs first, so the path loaded below is whatever it leaves in
        ' LibraryConfig.ConfigPath.
        UseTestProfile()
        ' The copy goes into the shared document and ConfigNode is pointed at its root, so code
        ' under test that reads ConfigNode sees this copy.
        LibraryConfig.ConfigDocument.Load(LibraryConfig.ConfigPath)
        LibraryConfig.ConfigNode = LibraryConfig.ConfigDocument.DocumentElement
    End Sub

    ''' <summary>
    ''' Reads the file again from disk, not the shared ConfigDocument, so the assertions see only
    ''' what a form actually saved. Returns Nothing when no item has that name, and the Assert.Null
    ''' checks rely on that.
    ''' </summary>
    Private Shared Function Profile(ByVal name As String) As System.Xml.XmlElement
        Dim doc As New System.Xml.XmlDocument()
        doc.Load(LibraryConfig.ConfigPath)
        Return CType(doc.SelectSingleNode("/CodeLib/ConnectionProfileList/item[@name='" & name & "']"), System.Xml.XmlElement)
    End Function

    ' Registry values a test changes are put back afterwards (other tests and runs share them).
    Private Shared Sub WithSettings(ByVal keys() As String, ByVal body As Action)
        ' Chr(0) is the default GetSetting returns for an absent key, so in saved it marks "not
        ' set". Values are kept in the order of keys and restored by index.
        Dim saved = keys.Select(Function(k) GetSetting(LibraryConfig.Passphrase, "Settings", k, Chr(0))).ToArray()
        Try
            body()
        Finally
            For i = 0 To keys.Length - 1
                ' A key that was absent before is deleted only if the body created it. The check
                ' keeps DeleteSetting from being called on a key that is not there.
                If saved(i) = Chr(0) Then
                    If GetSetting(LibraryConfig.Passphrase, "Settings", keys(i), Chr(0)) <> Chr(0) Then DeleteSetting(LibraryConfig.Passphrase, "Settings", keys(i))
                Else
                    ' A key that had a value gets it back, even if the body deleted it.
                    SaveSetting(LibraryConfig.Passphrase, "Settings", keys(i), saved(i))
                End If
            Next
        End Try
    End Sub

    ' A database of its own whose CodeUsers the first login creates (Admin, empty password).
    Private Shared Function LoggedInDatabase() As String
        LoadTestConfig()
        Dim name = UniqueName("Users")
        ' The database is created from master. Its name comes from UniqueName, so runs and
        ' leftovers do not clash.
        Using master = Connect("master")
            Call New SqlCommand("CREATE DATABASE " & name, master).ExecuteNonQuery()
        End Using
        ' Connection must point at the new database before the login, so the login and the
        ' CodeUsers it creates work there.
        LibraryConfig.Connection = Connect(name)
        Dim login As New LoginForm()
        login.Show()
        login.txtLogin.Text = "Admin"
        ' Only the login name is set and the password box stays empty, which matches the Admin
        ' user the first login creates.
        login.btnOK.PerformClick()
        Return name
    End Function

    <Fact>
    Public Sub NewProfileIsSavedWithItsPasswordEncryptedAndADuplicateNameIsRefused()
        LoadTestConfig()
        Dim dlg As New ConnectionDialog()
        dlg.Show()
        dlg.txtServer.Text = Server
        ' OK is enabled as soon as a server name is there, before any profile name is typed.
        Assert.True(dlg.btnOK.Enabled)
        dlg.txtProfile.Text = "Second"
        dlg.rbSQL.Checked = True
        dlg.txtLogin.Text = User
        dlg.txtPassword.Text = Password
        dlg.btnOK.PerformClick()
        Dim item = Profile("Second")
        Assert.Equal(Server, item("ServerName").InnerText)
        Assert.Equal("False", item("UseTrusted").InnerText)
        ' The stored password differs from the typed one but decrypts back to it with AppLabel as
        ' the key.
        Assert.NotEqual(Password, item("Password").InnerText)
        Assert.Equal(Password, LibraryConfig.DecryptString(item("Password").InnerText, LibraryConfig.AppLabel))

        Dim again As New ConnectionDialog()
        again.Show()
        again.txtProfile.Text = "Second"
        again.txtServer.Text = "elsewhere"
        Dim refused = False
        ' Every message box is noted and answered OK; other forms are left alone.
        Dim t = Answerer(Sub(f) If IsMessageBox(f) Then refused = True : f.DialogResult = DialogResult.OK)
        again.btnOK.PerformClick()
        t.Dispose()
        Assert.True(refused)
        ' DialogResult stays None, so the refused dialog stays open instead of closing as if it
        ' had saved.
        Assert.Equal(DialogResult.None, again.DialogResult)
        ' The existing profile's server is unchanged, so "elsewhere" was never written.
        Assert.Equal(Server, Profile("Second")("ServerName").InnerText)
        dlg.Dispose()
        again.Dispose()
    End Sub

    <Fact>
    Public Sub EditingAProfileUnderANewNameRenamesIt()
        LoadTestConfig()
        ' Built with a profile name, the dialog edits the existing Test profile.
        Dim dlg As New ConnectionDialog("Test")
        dlg.Show()
        dlg.txtProfile.Text = "Renamed"
        dlg.btnOK.PerformClick()
        dlg.Dispose()
        ' Saving under a new name removes the old item rather than leaving a copy beside it.
        Assert.Null(Profile("Test"))
        Assert.Equal(Server, Profile("Renamed")("ServerName").InnerText)
    End Sub

    <Fact>
    Public Sub ANewProfileNamedWithAnApostropheIsSavedUnderItsTrimmedName()
        LoadTestConfig()
        Dim dlg As New ConnectionDialog()
        dlg.Show()
        dlg.txtServer.Text = Server
        dlg.txtProfile.Text = " O'Brien "
        dlg.btnOK.PerformClick()
        ' Spaces around the name are dropped, so " O'Brien " becomes "O'Brien".
        Assert.Equal("O'Brien", dlg.ProfileName)
        dlg.Dispose()
        Dim doc As New System.Xml.XmlDocument()
        doc.Load(LibraryConfig.ConfigPath)
        ' The XPath literal is in double quotes because the name itself holds an apostrophe.
        Assert.Equal(Server, doc.SelectSingleNode("/CodeLib/ConnectionProfileList/item[@name=""O'Brien""]/ServerName").InnerText)
    End Sub

    <Fact>
    Public Sub TestConnectionReportsAWrongPasswordThenSuccess()
        LoadTestConfig()
        Dim dlg As New ConnectionDialog()
        dlg.Show()
        dlg.txtServer.Text = Server
        dlg.rbSQL.Checked = True
        dlg.txtLogin.Text = User
        Dim captions As New List(Of String)
        ' The captions of the message boxes are collected in the order they appear.
        Dim t = Answerer(Sub(f) If IsMessageBox(f) Then captions.Add(f.Text) : f.DialogResult = DialogResult.OK)
        dlg.txtPassword.Text = "wrong"
        dlg.btnTest.PerformClick()
        dlg.txtPassword.Text = Password
        dlg.btnTest.PerformClick()
        t.Dispose()
        dlg.Dispose()
        ' The wrong password gives exactly one "Error" box and the right one exactly one
        ' "Information" box, in that order.
        Assert.Equal({"Error", "Information"}, captions.ToArray())
    End Sub

    <Fact>
    Public Sub ProfilesFormEditsMakesDefaultOpensAndDeletesAProfile()
        LoadTestConfig()
        Dim form As New ConnectionProfilesForm()
        form.Show()
        form.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Test").Selected = True
        ' One handler serves every dialog the profiles form opens. An empty profile name marks the
        ' New dialog, which is cancelled. The Test profile gets its login changed to "other" and
        ' is saved. Message boxes, such as the delete confirmation, are answered Yes.
        Dim t = Answerer(Sub(f)
                             If TypeOf f Is ConnectionDialog Then
                                 Dim d = CType(f, ConnectionDialog)
                                 If d.txtProfile.Text = "" Then d.btnCancel.PerformClick() : Return
                                 If d.txtProfile.Text = "Test" Then d.txtLogin.Text = "other"
                                 d.btnOK.PerformClick()
                             ElseIf IsMessageBox(f) Then
                                 f.DialogResult = DialogResult.Yes
                             End If
                         End Sub)
        Try
            ' New, then Cancel: nothing is added.
            form.btnNew.PerformClick()
            ' Still one item: the test config holds only the Test profile, and the cancelled New
            ' added nothing.
            Assert.Equal(1, form.ListView1.Items.Count)
            form.btnEdit.PerformClick()
            Assert.Equal("other", Profile("Test")("UserName").InnerText)
            ' Each click flips Test's selected attribute, first to "0" and then back to "1", so
            ' the profile started out as the default.
            form.btnDefault.PerformClick()
            Assert.Equal("0", Profile("Test").GetAttribute("selected"))
            form.btnDefault.PerformClick()
            Assert.Equal("1", Profile("Test").GetAttribute("selected"))
            form.btnOpen.PerformClick()
            ' The connection string comes from the edited profile, with the new login "other" and
            ' the decrypted password.
            Assert.Contains("data source=" & Server & ";user id=other;password=" & Password & ";", form.connString)
            form.btnDelete.PerformClick()
            Assert.Null(Profile("Test"))
            ' The deletion shows both in the saved file and in the list.
            Assert.Equal(0, form.ListView1.Items.Count)
        Finally
            t.Dispose()
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AProfileNamedWithAnApostropheOpensAndIsDeleted()
        LoadTestConfig()
        ' The profile is renamed in the shared in-memory config and saved to disk, so the profiles
        ' form reads the apostrophe name from the file.
        CType(LibraryConfig.ConfigNode.SelectSingleNode("/CodeLib/ConnectionProfileList/item[@name='Test']"), System.Xml.XmlElement).SetAttribute("name", "O'Brien")
        LibraryConfig.ConfigDocument.Save(LibraryConfig.ConfigPath)
        Dim form As New ConnectionProfilesForm()
        form.Show()
        Dim t = Answerer(Sub(f) If IsMessageBox(f) Then f.DialogResult = DialogResult.Yes)
        Try
            form.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "O'Brien").Selected = True
            form.btnOpen.PerformClick()
            ' Open still finds the profile by its apostrophe name and builds its connection
            ' string.
            Assert.Contains("data source=" & Server & ";user id=" & User & ";", form.connString)
            form.btnDelete.PerformClick()
            Dim doc As New System.Xml.XmlDocument()
            doc.Load(LibraryConfig.ConfigPath)
            ' With its only item deleted, the saved list has no items left.
            Assert.Equal(0, doc.SelectNodes("/CodeLib/ConnectionProfileList/item").Count)
        Finally
            t.Dispose()
            form.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ReconnectLogsTheUserOffAndTheMenusFollowTheNewUsersRights()
        Dim form = StartProgram()
        ' Lowercased so the name in the later SELECT matches the one inserted.
        Dim user = UniqueName("u").ToLower()
        Try
            ' After start, Admin is marked as logged on and Tools menu item 3 is enabled for it.
            Assert.True(CBool(Scalar("CodeLib", "SELECT Logged FROM CodeUsers WHERE Username = 'Admin'")))
            Assert.True(form._menuControl.MenuCommands(3).MenuCommands(3).Enabled)
            Using conn = Connect("CodeLib")
                ' Read-write (1) and may change the password (4), no administrator (8).
                Dim cmd As New SqlCommand("INSERT [CodeUsers] ([Username], [Password], [Rights]) VALUES (@u, @p, 5)", conn)
                cmd.Parameters.AddWithValue("@u", user)
                ' The password is stored the way the program stores it, EncryptString with
                ' AppLabel, so the login form can match "pw".
                cmd.Parameters.AddWithValue("@p", LibraryConfig.EncryptString("pw", LibraryConfig.AppLabel))
                cmd.ExecuteNonQuery()
            End Using
            ' This is the reconnect chain. The profiles form opens Test, the login form that
            ' follows signs in as the new user, and any message box is acknowledged.
            Dim t = Answerer(Sub(f)
                                 If TypeOf f Is ConnectionProfilesForm Then
                                     Dim p = CType(f, ConnectionProfilesForm)
                                     p.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "Test").Selected = True
                                     p.btnOpen.PerformClick()
                                 ElseIf TypeOf f Is LoginForm Then
                                     Dim login = CType(f, LoginForm)
                                     login.txtLogin.Text = user
                                     login.txtPassword.Text = "pw"
                                     login.btnOK.Enabled = True
                                     login.btnOK.PerformClick()
                                 ElseIf IsMessageBox(f) Then
                                     f.DialogResult = DialogResult.OK
                                 End If
                             End Sub)
            ' File > Connect...
            form._menuControl.MenuCommands(0).MenuCommands(3).OnClick(EventArgs.Empty)
            t.Dispose()
            ' Reconnecting logs Admin off and the new user on. With rights 5, which lack
            ' administrator bit 8, Tools item 3 becomes disabled while item 4 is enabled.
            Assert.False(CBool(Scalar("CodeLib", "SELECT Logged FROM CodeUsers WHERE Username = 'Admin'")))
            Assert.True(CBool(Scalar("CodeLib", "SELECT Logged FROM CodeUsers WHERE Username = '" & user & "'")))
            Assert.False(form._menuControl.MenuCommands(3).MenuCommands(3).Enabled)
            Assert.True(form._menuControl.MenuCommands(3).MenuCommands(4).Enabled)
        Finally
            CloseProgram(form)
        End Try
        ' Closing the program logs the current user off as well.
        Assert.False(CBool(Scalar("CodeLib", "SELECT Logged FROM CodeUsers WHERE Username = '" & user & "'")))
    End Sub

    <Fact>
    Public Sub AdminAddsEditsResetsAndDeletesAUserFromTheListsMenu()
        Dim db = LoggedInDatabase()
        Dim mgr As New UserManagerForm()
        mgr.Show()
        ' Each dialog is answered once (a dialog still closing stays visible for a tick).
        Dim answered As New HashSet(Of Form)
        Dim t = Answerer(Sub(f)
                             ' HashSet.Add returns False for a form seen before, so that form is
                             ' skipped.
                             If Not answered.Add(f) Then Return
                             If TypeOf f Is EditUserForm Then
                                 Dim d = CType(f, EditUserForm)
                                 ' The caption tells Add from Edit. Add fills in "bob" as
                                 ' read-only; Edit clears read-only.
                                 If d.Text = "Add User" Then
                                     d.txtLogin.Text = "bob"
                                     d.txtPassword.Text = "pw1"
                                     d.cbReadOnly.Checked = True
                                 Else
                                     d.cbReadOnly.Checked = False
                                 End If
                                 d.btnOK.Enabled = True
                                 ' The click is posted with BeginInvoke, so it runs after this
                                 ' callback returns instead of inside it.
                                 d.BeginInvoke(New MethodInvoker(AddressOf d.btnOK.PerformClick))
                             ElseIf TypeOf f Is ChangePasswordForm Then
                                 ' Its OK shows a message box: clicked after this tick ends, so the
                                 ' next tick can answer that box.
                                 Dim d = CType(f, ChangePasswordForm)
                                 d.txtNew.Text = "pw2"
                                 d.txtVerify.Text = "pw2"
                                 d.BeginInvoke(New MethodInvoker(AddressOf d.btnOK.PerformClick))
                             ElseIf IsMessageBox(f) Then
                                 f.DialogResult = DialogResult.Yes
                             End If
                         End Sub)
        ' Both Selected and FocusedItem are set, so the menu handlers find the row whichever of
        ' the two they read.
        Dim pick = Sub(name As String)
                       Dim row = mgr.lvUsers.Items.Cast(Of ListViewItem).First(Function(i) i.Text = name)
                       row.Selected = True
                       mgr.lvUsers.FocusedItem = row
                   End Sub
        Try
            Assert.Equal({"Admin"}, mgr.lvUsers.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
            ' Popup item 0 adds, 1 edits, 4 changes the password and 2 deletes.
            mgr._popupMenu.MenuCommands(0).OnClick(EventArgs.Empty)
            ' Read-only leaves out read-write bit 1, so bob starts with only 4, which lets him
            ' change his password.
            Assert.Equal(4, CInt(Scalar(db, "SELECT [Rights] FROM [CodeUsers] WHERE [Username] = 'bob'")))
            pick("bob")
            mgr._popupMenu.MenuCommands(1).OnClick(EventArgs.Empty)
            ' Edit clears read-only, so the rights become 4 + 1 = 5.
            Assert.Equal(5, CInt(Scalar(db, "SELECT [Rights] FROM [CodeUsers] WHERE [Username] = 'bob'")))
            pick("bob")
            mgr._popupMenu.MenuCommands(4).OnClick(EventArgs.Empty)
            ' The stored value equals EncryptString's output for "pw2" under the same key, so a
            ' fresh encryption of the new password matches it.
            Assert.Equal(LibraryConfig.EncryptString("pw2", LibraryConfig.AppLabel), CStr(Scalar(db, "SELECT [Password] FROM [CodeUsers] WHERE [Username] = 'bob'")))
            pick("Admin")
            mgr._popupMenu.MenuCommands(2).OnClick(EventArgs.Empty)
            ' Delete on Admin leaves the Admin row in place, even with Yes given to every box.
            Assert.Equal(1, CInt(Scalar(db, "SELECT COUNT(*) FROM [CodeUsers] WHERE [Username] = 'Admin'")))
            pick("bob")
            mgr._popupMenu.MenuCommands(2).OnClick(EventArgs.Empty)
            ' bob is deleted from the table, and the list shows Admin only again.
            Assert.Equal(0, CInt(Scalar(db, "SELECT COUNT(*) FROM [CodeUsers] WHERE [Username] = 'bob'")))
            Assert.Equal({"Admin"}, mgr.lvUsers.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
        Finally
            t.Dispose()
            mgr.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AdminChangesOwnPasswordOnlyWithTheOldOne()
        Dim db = LoggedInDatabase()
        Dim messages = 0
        ' Every message box is counted and closed with OK.
        Dim t = Answerer(Sub(f) If IsMessageBox(f) Then messages += 1 : f.DialogResult = DialogResult.OK)
        Dim dlg As New ChangePasswordForm()
        dlg.lblUser.Text = "Admin"
        dlg.Show()
        dlg.txtOld.Text = "wrong"
        dlg.txtNew.Text = "new"
        dlg.txtVerify.Text = "new"
        dlg.btnOK.PerformClick()
        ' Read after the click with the wrong old password, before the second click.
        Dim before = CStr(Scalar(db, "SELECT [Password] FROM [CodeUsers] WHERE [Username] = 'Admin'"))
        dlg.txtOld.Text = ""
        ' Admin's password is empty, so an empty old password is the correct one.
        dlg.btnOK.PerformClick()
        t.Dispose()
        ' The wrong old password left the stored empty password untouched.
        Assert.Equal(LibraryConfig.EncryptString("", LibraryConfig.AppLabel), before)
        Assert.Equal(LibraryConfig.EncryptString("new", LibraryConfig.AppLabel), CStr(Scalar(db, "SELECT [Password] FROM [CodeUsers] WHERE [Username] = 'Admin'")))
        ' Two message boxes appear in all over the two clicks.
        Assert.Equal(2, messages)
    End Sub

    <Fact>
    Public Sub ChangePasswordFieldsAreReachedInOrderAndByTheirLabelsKeys()
        Dim dlg As New ChangePasswordForm()
        dlg.lblUser.Text = "Admin"
        dlg.Show()
        ' Focus starts on the old-password box.
        Assert.Same(dlg.txtOld, dlg.ActiveControl)
        ' ProcessMnemonic is called through Invoke with a label's access key. Each key moves focus
        ' to the text box after its label: p to new, v to verify, o back to old.
        Invoke(dlg, "ProcessMnemonic", "p"c)
        Assert.Same(dlg.txtNew, dlg.ActiveControl)
        Invoke(dlg, "ProcessMnemonic", "v"c)
        Assert.Same(dlg.txtVerify, dlg.ActiveControl)
        Invoke(dlg, "ProcessMnemonic", "o"c)
        Assert.Same(dlg.txtOld, dlg.ActiveControl)
        dlg.Dispose()
    End Sub

    <Fact>
    Public Sub OptionsAreStoredInTheRegistry()
        ' Every key the options dialog may write is saved and restored, not just the four set
        ' here.
        WithSettings({"SaveLayout", "SaveState", "Quality", "BackupDB", "BackupPath", "Language", "QuickLaunch", "Desktop"},
            Sub()
                Dim dlg As New OptionsDialog()
                dlg.Show()
                ' The grid's selected object is the settings object the dialog saves on OK, so
                ' changes are made on it directly rather than through the grid.
                Dim s = CType(dlg.PropertyGrid1.SelectedObject, AppSettings)
                s.SaveLayout = True
                s.BackupDB = True
                s.BackupPath = "/tmp/backups"
                s.Quality = "80%"
                dlg.btnOK.PerformClick()
                dlg.Dispose()
                ' Quality is set as "80%" and stored as "80", without the percent sign.
                Assert.Equal("80", GetSetting(LibraryConfig.Passphrase, "Settings", "Quality", ""))
                Assert.Equal("True", GetSetting(LibraryConfig.Passphrase, "Settings", "SaveLayout", ""))
                Assert.Equal("True", GetSetting(LibraryConfig.Passphrase, "Settings", "BackupDB", ""))
                Assert.Equal("/tmp/backups", GetSetting(LibraryConfig.Passphrase, "Settings", "BackupPath", ""))
            End Sub)
    End Sub

    <Fact>
    Public Sub BackupAtStartWritesEachLibraryIntoTheBackupFolder()
        ' A first run, with backup off, creates the library to back up.
        Dim first = StartProgram()
        Dim name = UniqueName("Bak")
        CreateLibrary(name)
        CloseProgram(first)
        ' The folder name is not yet in use, so whatever the folder holds afterwards comes from
        ' this start.
        Dim folder = Path.Combine(Path.GetTempPath(), UniqueName("backup"))
        WithSettings({"BackupDB", "BackupPath"},
            Sub()
                SaveSetting(LibraryConfig.Passphrase, "Settings", "BackupDB", "True")
                SaveSetting(LibraryConfig.Passphrase, "Settings", "BackupPath", folder)
                ' Starting with BackupDB on and the folder set is enough; the program is closed
                ' again at once.
                CloseProgram(StartProgram())
            End Sub)
        ' The backup file is named after the library, with .xml added.
        Assert.True(File.Exists(Path.Combine(folder, name & ".xml")))
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub LayoutPanelsTabAndSelectedItemComeBackAfterARestart()
        ' Every key that layout and state saving touch is put back, so other tests start with
        ' their own layout.
        WithSettings({"SaveLayout", "SaveState", "PointX", "PointY", "SizeW", "SizeH", "TabPage", "StateID_SQL", "StateDB_SQL", "panelPicHeight", "panelPicListHeight", "lvFileHeight"},
            Sub()
                SaveSetting(LibraryConfig.Passphrase, "Settings", "SaveLayout", "True")
                SaveSetting(LibraryConfig.Passphrase, "Settings", "SaveState", "True")
                Dim form = StartProgram()
                Dim node = OpenLibraryWithItem(form)
                ' The second tab is selected, to be restored on the next start.
                form.tbContent.SelectedIndex = 1
                ' The Search panel closed from its caption's x; View > Search shows it checked no more.
                form.DockManager.HideContent(CType(GetField(form, "_searchContent"), Crownwood.Magic.Docking.Content))
                ' Menu 2, item 2 is View > Search.
                Dim searchItem = form._menuControl.MenuCommands(2).MenuCommands(2)
                ' OnUpdate refreshes the item's Checked flag from the panel's state.
                searchItem.OnUpdate(EventArgs.Empty)
                Assert.False(searchItem.Checked)
                ' Location and size are set to values checked after the restart.
                form.Location = New Point(40, 30)
                form.Size = New Size(900, 700)
                CloseProgram(form)

                Dim again = StartProgram()
                Try
                    ' The place too, not centred on the screen.
                    Assert.Equal(New Point(40, 30), again.Location)
                    Assert.Equal(New Size(900, 700), again.Size)
                    Assert.False(CType(GetField(again, "_searchContent"), Crownwood.Magic.Docking.Content).Visible)
                    Assert.Equal(1, again.tbContent.SelectedIndex)
                    ' The same item under the same parent is selected after the restart. They are
                    ' compared by text because the tree is rebuilt.
                    Assert.Equal(node.Text, again.tvCodeItems.SelectedNode.Text)
                    Assert.Equal(node.Parent.Text, again.tvCodeItems.SelectedNode.Parent.Text)
                    ' View > Search shows the panel again.
                    again._menuControl.MenuCommands(2).MenuCommands(2).OnClick(EventArgs.Empty)
                    Assert.True(CType(GetField(again, "_searchContent"), Crownwood.Magic.Docking.Content).Visible)
                Finally
                    CloseProgram(again)
                    ' The layout file the program wrote beside its executable is removed, so later
                    ' starts do not load it.
                    File.Delete(Path.Combine(Application.StartupPath, "CodeLib_layout.xml"))
                End Try
            End Sub)
    End Sub

    <Fact>
    Public Sub TrayHidesTheWindowItsOpenBringsItBackAndItsAboutOpensTheOptions()
        Dim form = StartProgram()
        Try
            ' Tools > System Tray
            form._menuControl.MenuCommands(3).MenuCommands(1).OnClick(EventArgs.Empty)
            ' The window is hidden and the tray icon shown in its place; Show reverses both.
            Assert.False(form.Visible)
            Assert.True(form.niSysTray.Visible)
            form.miSysShow.PerformClick()
            Assert.True(form.Visible)
            Assert.False(form.niSysTray.Visible)
            Dim opened = False
            ' The tray's About opens the options dialog, which is closed at once.
            Dim t = Answerer(Sub(f) If TypeOf f Is OptionsDialog Then opened = True : f.Close())
            form.miSysAbout.PerformClick()
            t.Dispose()
            Assert.True(opened)
        Finally
            CloseProgram(form)
        End Try
    End Sub

    ' Tray menu > Exit ends the process at once (End), in a process of its own.
    <Fact>
    Public Sub TrayExitEndsTheProgram()
        ' Only the child process, started with CODELIB_CHILD set to this test's name, runs the
        ' program. The parent goes straight to AssertEndsInOwnProcess.
        If Environment.GetEnvironmentVariable("CODELIB_CHILD") = "TrayExitEndsTheProgram" Then
            Dim form = StartProgram()
            ' Tools > System Tray, then the tray menu's Exit.
            form._menuControl.MenuCommands(3).MenuCommands(1).OnClick(EventArgs.Empty)
            form.miSysExit.PerformClick()
            ' The condition never holds, so only the process ending stops this wait.
            Pump(Function() False, 60, "the end")
        End If
        AssertEndsInOwnProcess("JobsSessionTests.TrayExitEndsTheProgram")
    End Sub

    ' Each dialog of these menus is closed unused; the answerer checks that its caller
    ' disposed it (Mono's finalizer crashed the program on dialogs left to it).
    <Fact>
    Public Sub DialogsOfTheMenusAreDisposedOnceClosed()
        Dim form = StartProgram()
        ' The library opens before and closes after the count: its WaitForm is no dialog of a menu.
        OpenLibraryWithItem(form)
        ' Holds the type names of the non-message dialogs shown. As a set, a dialog seen on
        ' several ticks counts once.
        Dim shown As New HashSet(Of String)
        Dim t = Answerer(Sub(f)
                             If Not IsMessageBox(f) Then shown.Add(f.GetType().Name)
                             ' Message boxes are answered OK and every other dialog Cancel, so
                             ' each handler returns without doing its job.
                             f.DialogResult = IIf(IsMessageBox(f), DialogResult.OK, DialogResult.Cancel)
                         End Sub)
        Try
            For Each handler In {"ShowUsersClick", "ShowOptionsDialog", "ReportBugClick", "ShowHelpFile", "NewLibraryClick", "EditItemPropertiesClick", "ShowDatabasePropertiesClick", "SetDefaultSyntax", "InitializeSearch"}
                ' Each handler is called through Invoke with the main form as sender, as a menu
                ' click would call it.
                Invoke(form, handler, form, EventArgs.Empty)
            Next
        Finally
            t.Dispose()
            CloseProgram(form)
        End Try
        ' Nine handlers give nine distinct dialog types, so each handler showed a dialog of its
        ' own type.
        Assert.Equal(9, shown.Count)
    End Sub

    <Fact>
    Public Sub HelpFileIsFetchedFromTheAddressInItsSetting()
        ' This small body is served while parts is False.
        Dim content = Text.Encoding.ASCII.GetBytes("help file body")
        Dim listener As New HttpListener()
        ' The port is picked at random from 18000 to 18999, which makes a clash with another
        ' listener less likely.
        Dim port = 18000 + New Random().Next(1000)
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        ' While busy, GET requests fail with 503, and HEAD still answers with the length.
        Dim busy = True
        ' A file over 20000 bytes from a server that takes ranges comes in four parts.
        Dim large(49999) As Byte
        ' Seed 7 gives the same 50000 bytes on every run.
        Call New Random(7).NextBytes(large)
        Dim parts = False
        Dim server As New Threading.Thread(Sub()
                                               Try
                                                   ' Serves one request at a time until Stop. The
                                                   ' exception GetContext raises when the listener
                                                   ' stops ends the thread quietly.
                                                   While listener.IsListening
                                                       Dim ctx = listener.GetContext()
                                                       ' The small body's length is the default; the parts
                                                       ' and busy branches overwrite it.
                                                       ctx.Response.ContentLength64 = content.Length
                                                       Dim range = ctx.Request.Headers("Range")
                                                       ' In parts mode, a Range such as "bytes=100-12499"
                                                       ' gets 206 with those bytes. Substring(6) drops
                                                       ' "bytes=", giving first 100, last 12499 and length
                                                       ' 12400. "bytes=100-" runs to byte 49999, and with
                                                       ' no Range all 50000 bytes are sent.
                                                       If parts Then
                                                           Dim first = 0
                                                           Dim last = large.Length - 1
                                                           If range IsNot Nothing Then
                                                               ctx.Response.StatusCode = 206
                                                               first = CInt(range.Substring(6).Split("-"c)(0))
                                                               If Not range.EndsWith("-") Then last = CInt(range.Substring(6).Split("-"c)(1))
                                                           End If
                                                           ctx.Response.ContentLength64 = last - first + 1
                                                           ' HEAD gets only the length; GET also gets the
                                                           ' bytes.
                                                           If ctx.Request.HttpMethod = "GET" Then ctx.Response.OutputStream.Write(large, first, last - first + 1)
                                                       ElseIf busy AndAlso ctx.Request.HttpMethod = "GET" Then
                                                           ctx.Response.StatusCode = 503
                                                           ctx.Response.ContentLength64 = 0
                                                       ElseIf ctx.Request.HttpMethod <> "HEAD" Then
                                                           ctx.Response.OutputStream.Write(content, 0, content.Length)
                                                       End If
                                                       ' Closing the response sends it and frees the loop
                                                       ' for the next request.
                                                       ctx.Response.Close()
                                                   End While
                                               Catch ex As Exception
                                               End Try
                                           End Sub)
        ' A background thread does not keep the test process alive.
        server.IsBackground = True
        server.Start()
        ' This is the download's target beside the program; a part file carries a suffix such as
        ' ".0".
        Dim helpFile = Path.Combine(Application.StartupPath, "CodeLib.chm")
        WithSettings({"HelpURL"},
            Sub()
                Dim dlg As New UpdateHelpForm()
                dlg.Show()
                ' No address: the download fails and says so; the program goes on.
                dlg.btnDownload.PerformClick()
                ' Waits until the button is enabled again and the status reports the failure.
                Pump(Function() dlg.btnDownload.Enabled AndAlso dlg.lblStatus.Text.StartsWith("Download failed"), 30, "failed download")
                ' The server fails the transfer itself: the stopped part is reported as a failure.
                dlg.txtURL.Text = "http://127.0.0.1:" & port & "/CodeLib.chm"
                dlg.btnDownload.PerformClick()
                ' With the 503, part 0 is reported as stopped.
                Pump(Function() dlg.btnDownload.Enabled AndAlso dlg.lblStatus.Text = "Download failed: part 0 stopped.", 30, "stopped download")
                ' From here on, GET requests succeed.
                busy = False
                dlg.btnDownload.PerformClick()
                ' Success closes the dialog with OK, and the file then holds exactly the small
                ' body.
                Pump(Function() dlg.DialogResult = DialogResult.OK, 30, "help download")
                Assert.Equal(content, File.ReadAllBytes(helpFile))
                ' Switches the server to range answers with the large file.
                parts = True
                ' Part 0 of an earlier try that stopped resumes where it stopped.
                File.WriteAllBytes(helpFile & ".0", large.Take(100).ToArray())
                ' A fresh dialog meets the 100 bytes of part 0 already on disk, so by the range
                ' example above that part asks again from byte 100.
                dlg = New UpdateHelpForm()
                dlg.Show()
                dlg.btnDownload.PerformClick()
                Pump(Function() dlg.DialogResult = DialogResult.OK, 30, "help download in parts")
                ' The resumed part plus the rest give exactly the 50000 bytes.
                Assert.Equal(large, File.ReadAllBytes(helpFile))
            End Sub)
        ' Stop also ends the server thread's loop.
        listener.Stop()
        File.Delete(helpFile)
    End Sub

    <Fact>
    Public Sub AboutListsSystemFactsAndShowsTheCrcOfADroppedFile()
        ' The external address lookup goes to a proxy on this machine that is not there.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:9")
        Dim file = Path.GetTempFileName()
        ' "123456789" is the standard CRC-32 check input, and its CRC-32 is CBF43926.
        IO.File.WriteAllText(file, "123456789")
        Dim about As New AboutForm()
        about.Show()
        Dim names = about.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
        Assert.Contains("CPU", names)
        Assert.Contains("OS Version", names)
        Assert.Contains("HostName", names)
        ' The assembly version is shown with "Version " in front.
        Assert.Equal("Version 1.0.0.0", about.lblVersion.Text)
        ' The drop handler is called through Invoke with a FileDrop payload of one path, as a real
        ' drop would deliver it.
        Invoke(about, "About_DragDrop", about, New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {file}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        Assert.Equal("CBF43926", about.CrcLabel.Text)
        about.Dispose()
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub AboutShowsTheCrcOfAFileDroppedWithAFolder()
        ' DefaultWebProxy is process-wide, so this sends every default web request in the process
        ' to the unused local port.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:9")
        Dim file = Path.GetTempFileName()
        IO.File.WriteAllText(file, "123456789")
        Dim about As New AboutForm()
        about.Show()
        ' The folder comes first in the drop; it is passed over and the file's CRC is shown.
        Invoke(about, "About_DragDrop", about, New DragEventArgs(New DataObject(DataFormats.FileDrop, New String() {Path.GetTempPath(), file}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        Assert.Equal("CBF43926", about.CrcLabel.Text)
        about.Dispose()
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub BugReportWritesTheMailFileWithItsAttachment()
        Dim attachment = Path.Combine(Path.GetTempPath(), UniqueName("log") & ".txt")
        File.WriteAllText(attachment, "trace")
        Dim mailFile = Mailer.MailFolder & "t.eml"
        ' The file is deleted first, and File.Delete does not fail when it is missing, so the file
        ' read below is the one this send wrote.
        File.Delete(mailFile)
        Dim report As New BugReportForm()
        report.Show()
        report.rtbBug.Text = "The tree loses its selection"
        report.tbAttachment.Text = attachment
        ' Message boxes raised while sending are closed with OK.
        Dim t = Answerer(Sub(f) If IsMessageBox(f) Then f.DialogResult = DialogResult.OK)
        report.btnSend.PerformClick()
        t.Dispose()
        report.Dispose()
        Dim mail = File.ReadAllText(mailFile)
        Assert.Contains("Subject: CodeLib - ", mail)
        ' The attachment appears in the mail under its bare file name, not its full path.
        Assert.Contains("filename=""" & Path.GetFileName(attachment) & """", mail)
    End Sub

    <Fact>
    Public Sub ToolsMenuRunsTheConfigsExternalTools()
        Dim marker = Path.Combine(Path.GetTempPath(), UniqueName("tool"))
        ' A config of its own in temp, with no profiles and one TOOL entry.
        LibraryConfig.ConfigPath = Path.Combine(Path.GetTempPath(), UniqueName("CodeLib") & ".xml")
        ' The tool runs touch on the marker's bare name from the temp folder, so it creates the
        ' marker file there.
        File.WriteAllText(LibraryConfig.ConfigPath, "<CodeLib><ConnectionProfileList/><TOOL Title=""Touch"" FileName=""/usr/bin/touch"" Arguments=""" & Path.GetFileName(marker) & """ WorkingDirectory=""" & Path.GetTempPath() & """/></CodeLib>")
        Dim form As New MainForm()
        ' Only the main view is built, through Invoke, rather than the whole start-up; that is
        ' enough for the Tools menu to list the config's tools.
        Invoke(form, "InitializeMainView")
        ' The configured tool is the last item of the Tools menu.
        Dim tool = form._menuControl.MenuCommands(3).MenuCommands.Cast(Of Crownwood.Magic.Menus.MenuCommand).Last()
        Assert.Equal("Touch", tool.Text)
        tool.OnClick(EventArgs.Empty)
        ' The tool runs as a separate process, so the test waits for its file.
        Pump(Function() File.Exists(marker), 10, "the tool's file")
        File.Delete(marker)
        ' Open WaitForms are closed. ToList copies them first, because closing a form changes
        ' OpenForms.
        For Each f As Form In Application.OpenForms.OfType(Of WaitForm)().ToList()
            f.Close()
        Next
        form.Dispose()
    End Sub

End Class
