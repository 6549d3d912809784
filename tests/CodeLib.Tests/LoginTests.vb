Imports System.Data.SqlClient
Imports System.Windows.Forms

' Log in: LoginForm (LoginForm.UserLogin.vb) on a database of its own, so the first run is a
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

    ' Any other error than the missing table (here a lost connection) is reported; the table is
    ' not created again and the dialog stays.
    <Fact>
    Public Sub ALostConnectionIsReportedAndTheDialogStays()
        Dim db = FreshDatabase()
        TryLogIn("")
        LibraryConfig.Connection.Close()
        Dim messages As Integer = 0
        Dim t = Answerer(Sub(f)
                             If f.GetType().FullName.Contains("MessageBox") Then messages += 1 : f.DialogResult = DialogResult.OK
                         End Sub)
        Dim login = TryLogIn("")
        t.Dispose()
        Assert.Equal(1, messages)
        Assert.True(login.Visible)
        LibraryConfig.Connection = Connect(db)
        SetField(login, "isUserFound", True)
        SetField(login, "isLoggedIn", True)
        login.Close()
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

    ' Cancel or Escape closes the dialog: its Closing ends the program, once. Application.Exit raises
    ' Closing again on every open form; here each end begun is stopped at its first step, the
    ' command it disposes.
    <Fact>
    Public Sub ClosingEndsTheProgramOnce()
        Dim login As New LoginForm()
        login.Show()
        Dim ends As Integer = 0
        LibraryConfig.Command = New SqlCommand()
        AddHandler LibraryConfig.Command.Disposed, Sub()
                                                       ends += 1
                                                       Throw New OperationCanceledException()
                                                   End Sub
        For i = 1 To 2
            Try
                Invoke(login, "OnClosing", New System.ComponentModel.CancelEventArgs())
            Catch ex As TargetInvocationException When TypeOf ex.InnerException Is OperationCanceledException
            End Try
        Next
        Assert.Equal(1, ends)
        login.Dispose()
    End Sub

    ' Escape on the login at the start ends the program without an error: in a process of its own,
    ' as End ends the process.
    <Fact>
    Public Sub EscapeOnTheLoginAtTheStartEndsTheProgram()
        If Environment.GetEnvironmentVariable("CODELIB_CHILD") = "EscapeOnTheLoginAtTheStartEndsTheProgram" Then
            UseTestProfile()
            Dim form As New MainForm()
            Answerer(Sub(f) If TypeOf f Is LoginForm Then Invoke(f, "ProcessDialogKey", Keys.Escape))
            form.Show()
            Pump(Function() False, 60, "the end")
        End If
        AssertEndsInOwnProcess("LoginTests.EscapeOnTheLoginAtTheStartEndsTheProgram")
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
