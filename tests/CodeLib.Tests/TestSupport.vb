Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows.Forms

' Starts the program as a user does (profile in the config, login answered) and gives the tests
' the program's private members, message-loop pumping with a deadline and dialog answering.
Friend Module TestSupport

    Friend ReadOnly Server As String = Environment.GetEnvironmentVariable("CODELIB_TEST_SERVER")
    Friend ReadOnly User As String = Environment.GetEnvironmentVariable("CODELIB_TEST_USER")
    Friend ReadOnly Password As String = Environment.GetEnvironmentVariable("CODELIB_TEST_PASSWORD")

    Friend Function UniqueName(ByVal prefix As String) As String
        Return prefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ' Without pooling: a pool that saw a failed open (CodeLib not yet created) keeps failing for a while.
    Friend Function Connect(ByVal catalog As String) As SqlConnection
        Dim conn As New SqlConnection("initial catalog=" & catalog & ";data source=" & Server & ";user id=" & User & ";password=" & Password & ";pooling=false;")
        conn.Open()
        Return conn
    End Function

    ' A copy of the shipped CodeLib.xml with one selected profile pointing at the test server.
    Friend Sub UseTestProfile()
        Dim doc As New System.Xml.XmlDocument()
        doc.Load(Path.Combine(Application.StartupPath, "CodeLib.xml"))
        Dim item = doc.CreateElement("item")
        item.SetAttribute("name", "Test")
        item.SetAttribute("selected", "1")
        For Each pair In {({"UseTrusted", "False"}), ({"UserName", User}), ({"Password", LibraryConfig.EncryptString(Password, LibraryConfig.AppLabel)}), ({"ServerName", Server})}
            item.AppendChild(doc.CreateElement(pair(0))).InnerText = pair(1)
        Next
        doc.SelectSingleNode("/CodeLib/ConnectionProfileList").AppendChild(item)
        LibraryConfig.ConfigPath = Path.Combine(Path.GetTempPath(), UniqueName("CodeLib") & ".xml")
        doc.Save(LibraryConfig.ConfigPath)
    End Sub

    ' Every tick, hands each open form but the main window to answer (login, message boxes).
    Friend Function Answerer(ByVal answer As Action(Of Form)) As Timer
        Dim t As New DialogAnswerer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If Not TypeOf f Is MainForm AndAlso f.Visible Then answer(f)
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    ' A timer whose Tick answers dialogs. Disposed once the job has run, it checks that each of
    ' the program's modal dialogs it saw open was disposed by its caller: one left to Mono's
    ' finalizer crashes the program (Form.Dispose lays out its owner from the finalizer thread).
    Friend Class DialogAnswerer
        Inherits Timer
        Private ReadOnly seen As New HashSet(Of Form)

        Protected Overrides Sub OnTick(ByVal e As EventArgs)
            seen.UnionWith(Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal AndAlso f.GetType().Assembly Is GetType(MainForm).Assembly))
            MyBase.OnTick(e)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
            If disposing Then Assert.All(seen, Sub(f) Assert.True(f.IsDisposed, f.GetType().Name & " was left for the finalizer"))
        End Sub
    End Class

    ' Logs in as Admin with the empty password and says OK to any message box.
    Friend Sub AnswerLoginAndMessages(ByVal f As Form)
        If TypeOf f Is LoginForm Then
            Dim login = CType(f, LoginForm)
            login.txtLogin.Text = "Admin"
            login.txtPassword.Text = ""
            login.btnOK.Enabled = True
            login.btnOK.PerformClick()
        ElseIf f.GetType().FullName.Contains("MessageBox") Then
            f.DialogResult = DialogResult.OK
        End If
    End Sub

    ' The start as Sub Main runs it, up to the main window with the connection open.
    Friend Function StartProgram() As MainForm
        UseTestProfile()
        ' The open libraries are Shared: a window of an earlier test must not leave its own.
        MainForm.NodeRegistry.Clear()
        Dim form As New MainForm()
        Dim t = Answerer(AddressOf AnswerLoginAndMessages)
        Try
            form.Show()
            Pump(Function() form.Visible, 30, "main window")
        Finally
            t.Dispose()
        End Try
        Return form
    End Function

    ' Runs the test method again in a process of its own, with CODELIB_CHILD set to its name, for a
    ' job that ends the process (End): that process must end within a minute, with exit code 0.
    Friend Sub AssertEndsInOwnProcess(ByVal method As String)
        Dim run As New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" -method CodeLib.Tests.{2} -noshadow",
            Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "xunit.console.exe"), GetType(TestSupport).Assembly.Location, method))
        run.UseShellExecute = False
        run.RedirectStandardOutput = True
        run.EnvironmentVariables("CODELIB_CHILD") = method.Substring(method.IndexOf("."c) + 1)
        run.EnvironmentVariables("HOME") = Path.Combine(Path.GetTempPath(), UniqueName("home"))
        Dim child = Process.Start(run)
        Dim output = child.StandardOutput.ReadToEndAsync()
        If Not child.WaitForExit(60000) Then child.Kill()
        Assert.True(child.HasExited AndAlso child.ExitCode = 0, output.Result)
    End Sub

    Friend Sub Pump(ByVal done As Func(Of Boolean), ByVal seconds As Integer, ByVal what As String)
        Dim deadline = Date.Now.AddSeconds(seconds)
        While Not done()
            If Date.Now > deadline Then Throw New TimeoutException("Waited too long for " & what)
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    Private _codeLibMade As Boolean

    ' CodeLib and its CodeTable as the program's start makes them (LoadCodeTables), once a process;
    ' then LibraryConfig.Connection is a connection of the tests' own to CodeLib.
    Friend Sub OpenCodeLib()
        If Not _codeLibMade Then
            CloseProgram(StartProgram())
            MainForm.NodeRegistry.Clear()
            _codeLibMade = True
        End If
        LibraryConfig.Connection = Connect("CodeLib")
    End Sub

    ' Creates a library through NewTableForm: name typed, Enter in the name box. It is then the
    ' current library, as opening it would make it.
    Friend Sub CreateLibrary(ByVal name As String)
        Dim dlg As New NewTableForm()
        dlg.Show()
        dlg.TextBox1.Text = name
        PressKey(dlg.TextBox1, Keys.Enter)
        dlg.Dispose()
        LibraryConfig.ConnectionPrefix = name
    End Sub

    Friend Sub PressKey(ByVal c As Control, ByVal key As Keys)
        Invoke(c, "OnKeyUp", New KeyEventArgs(key))
    End Sub

    Friend Function Invoke(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Dim m = target.GetType().GetMethods(BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).
            First(Function(x) x.Name = name AndAlso x.GetParameters().Length = args.Length)
        Return m.Invoke(target, args)
    End Function

    Friend Function GetField(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(target)
    End Function

    Friend Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).SetValue(target, value)
    End Sub

    ' Closes the main window as File > Close window does (FormClosing logs the user off).
    Friend Sub CloseProgram(ByVal form As MainForm)
        Dim t = Answerer(Sub(f) If f.GetType().FullName.Contains("MessageBox") Then f.DialogResult = DialogResult.OK)
        Try
            form.Close()
            form.Dispose()
        Finally
            t.Dispose()
        End Try
    End Sub

    ' A new library (NewTableForm) with one item, opened as the program opens it and the item
    ' selected in the tree, so SaveFile and the file list work on it.
    Friend Function OpenLibraryWithItem(ByVal form As MainForm) As TreeNode
        Dim name = UniqueName("Lib")
        CreateLibrary(name)
        Using conn = Connect("CodeLib")
            Call New SqlCommand("INSERT INTO [Items" & name & "] (Description, iSort, ParentID) VALUES ('item', 1, 0)", conn).ExecuteNonQuery()
        End Using
        form.OpenDatabase(name, True)
        Dim node = form.tvCodeItems.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) n.Text = name).Nodes(0)
        form.tvCodeItems.SelectedNode = node
        SetField(form, "_currentNode", node)
        Return node
    End Function

    ' Stores a file on the selected item as a user's drop does (SaveFile) and selects its row.
    Friend Function StoreFile(ByVal form As MainForm, ByVal file As String) As ListViewItem
        Assert.True(CBool(Invoke(form, "SaveFile", file, False)))
        Dim row As ListViewItem = form.lvFile.Items(form.lvFile.Items.Count - 1)
        ' Mono's ListView keeps selections only once its window exists (a user sees the list).
        form.lvFile.CreateControl()
        Dim handle = form.lvFile.Handle
        For Each other As ListViewItem In form.lvFile.Items
            other.Selected = other Is row
        Next
        Return row
    End Function

End Module
