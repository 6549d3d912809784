Imports System.Data.SqlClient
Imports System.Windows.Forms

' Issue 16, log in: LoginForm (LoginForm.2.vb) on a database of its own, so the first run is a
' first run whatever ran before.
Public Class LoginTests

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
    Public Sub WrongPasswordIsRefused()
        FreshDatabase()
        TryLogIn("")
        Dim refused As Boolean = False
        Dim t = Answerer(Sub(f)
                             If f.GetType().FullName.Contains("MessageBox") Then refused = True : f.DialogResult = DialogResult.OK
                         End Sub)
        Dim login = TryLogIn("wrong")
        t.Dispose()
        Assert.True(refused)
        Assert.True(login.Visible)
        Assert.Equal("", login.txtPassword.Text)
        ' Hidden, not closed: closing a LoginForm that did not log in ends the program.
        login.Hide()
    End Sub

End Class
