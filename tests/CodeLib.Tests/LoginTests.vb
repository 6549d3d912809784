Imports System.Data.SqlClient
Imports System.Windows.Forms

' Issue 16, log in: LoginForm (LoginForm.2.vb) on a database of its own, so the first run is a
' first run whatever ran before.
Public Class LoginTests

    ' The config copy with the test profile, loaded as Startup loads it.
    Shared Sub New()
        UseTestProfile()
        LibraryConfig.ConfigDocument.Load(LibraryConfig.ConfigPath)
        LibraryConfig.ConfigNode = LibraryConfig.ConfigDocument.DocumentElement
    End Sub

    Private Shared Function FreshDatabase() As String
        Dim name = UniqueName("Login")
        Using master = Connect("master")
            Call New SqlCommand("CREATE DATABASE " & name, master).ExecuteNonQuery()
        End Using
        LibraryConfig.Connection = Connect(name)
        Return name
    End Function

    Private Shared Function TryLogIn(ByVal password As String) As LoginForm
        Dim login As New LoginForm()
        login.Show()
        login.txtLogin.Text = "Admin"
        login.txtPassword.Text = password
        login.btnOK.PerformClick()
        Return login
    End Function

    <Fact>
    Public Sub FirstRunCreatesCodeUsersWithAdmin()
        Dim db = FreshDatabase()
        Dim login = TryLogIn("")
        Assert.False(login.Visible)
        Using conn = Connect(db)
            Dim r = New SqlCommand("SELECT [Rights], [Logged] FROM [CodeUsers] WHERE [Username] = 'Admin'", conn).ExecuteReader()
            Assert.True(r.Read())
            Assert.Equal(13, CInt(r("Rights")))
            Assert.True(CBool(r("Logged")))
        End Using
    End Sub

    <Fact>
    Public Sub PasswordChangedLogsInAsTypedAndAWrongOneIsRefused()
        FreshDatabase()
        TryLogIn("")
        Dim messages As Integer = 0
        Dim t = Answerer(Sub(f)
                             If f.GetType().FullName.Contains("MessageBox") Then messages += 1 : f.DialogResult = DialogResult.OK
                         End Sub)
        Dim change As New ChangePasswordForm()
        change.lblUser.Text = "Admin"
        change.Show()
        change.txtNew.Text = "Pass1"
        change.txtVerify.Text = "Pass1"
        change.btnOK.PerformClick()
        change.Dispose()
        Dim login = TryLogIn("wrong")
        Dim again = TryLogIn("Pass1")
        t.Dispose()
        Assert.Equal(2, messages)
        Assert.True(login.Visible)
        Assert.Equal("", login.txtPassword.Text)
        Assert.False(again.Visible)
        ' Closing a LoginForm that did not log in ends the program: it is closed as a logged-in one.
        SetField(login, "isUserFound", True)
        SetField(login, "isLoggedIn", True)
        login.Close()
    End Sub

    ' Cancel or Escape closes the dialog: Closing ends the program through Application.Exit, which
    ' raises Closing on every open form. The test stops it there, before End; each end begun
    ' disposes LibraryConfig.Command, and a second one stops it too.
    <Fact>
    Public Sub ClosingWithoutLogInEndsTheProgramThroughApplicationExit()
        Dim login As New LoginForm()
        login.Show()
        Dim ends As Integer = 0
        LibraryConfig.Command = New SqlCommand()
        AddHandler LibraryConfig.Command.Disposed, Sub()
                                                       ends += 1
                                                       If ends > 1 Then Throw New InvalidOperationException("Closing began the end again")
                                                   End Sub
        AddHandler login.FormClosing, Sub(s, e)
                                          If e.CloseReason = CloseReason.ApplicationExitCall Then Throw New OperationCanceledException()
                                      End Sub
        Dim ex = Assert.Throws(Of TargetInvocationException)(Sub() Invoke(login, "OnClosing", New System.ComponentModel.CancelEventArgs()))
        Assert.IsType(Of OperationCanceledException)(ex.InnerException)
        login.Dispose()
    End Sub

    ' The profile list holds the profiles with the one in use selected; "..." opens the profiles dialog.
    <Fact>
    Public Sub ProfileListShowsTheProfileInUseAndOpensTheProfilesDialog()
        LibraryConfig.DefaultSetting = "Test"
        Dim login As New LoginForm()
        login.Show()
        Assert.Equal({"Test"}, login.cbProfileName.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray())
        Assert.Equal(0, login.cbProfileName.SelectedIndex)
        Dim opened As Boolean = False
        Dim t = Answerer(Sub(f)
                             If TypeOf f Is ConnectionProfilesForm Then opened = True : f.DialogResult = DialogResult.Cancel
                         End Sub)
        login.btnProfile.PerformClick()
        t.Dispose()
        Assert.True(opened)
        SetField(login, "isUserFound", True)
        SetField(login, "isLoggedIn", True)
        login.Close()
    End Sub

End Class
