Imports System.Data.SqlClient

''' <summary>
''' Login dialog that builds a SQL Server connection from the selected profile, checks the typed
''' user against the CodeUsers table, and reports success through DialogResult.OK when it closes.
''' </summary>
Public Class LoginForm

    ''' <summary>
    ''' Set True when the typed password matches the decrypted stored one; it is only cleared in the
    ''' not-found branch.
    ''' </summary>
    Private mflgCodesentOK As Boolean
    ''' <summary>
    ''' Set True when a user row is found whose Rights value has bit 2 clear. Success requires both
    ''' this flag and mflgCodesentOK.
    ''' </summary>
    Private mflgCancel As Boolean
    ''' <summary>
    ''' Counts failed attempts across both failure branches of btnOK_Click; it is never reset.
    ''' </summary>
    Private mintPasswordAttempts As Integer
    Private mstrConnectionString As String
    Public ProfileName As String = ""
    Private mblnConnected As Boolean
    ''' <summary>
    ''' Holds the decrypted password of the last user looked up. Load copies it into the password
    ''' box.
    ''' </summary>
    Private msProfilePass As String = ""
    Private mintUserRights As Integer

    Private mcmd As SqlCommand
    Private mdrUser As SqlDataReader

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

        If cbProfileName.SelectedIndex = -1 Then
            MessageBox.Show("Please select a Profile Name", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Dim profile As ProfileEntry = CType(cbProfileName.SelectedItem, ProfileEntry)
        ' Looks up the configuration item whose name attribute equals the chosen profile. If no
        ' item matches, the connection string keeps its previous value.
        AppSettings.xmlLoadedConnectionProfileList = AppSettings.xmlConfig.SelectNodes("/CodeLib/ConnectionProfileList/item[@name='" & profile.ProfileName & "']")
        If AppSettings.xmlLoadedConnectionProfileList.Count > 0 Then
            mstrConnectionString = "initial catalog=CodeLib;Connect Timeout=20;"
            mstrConnectionString = mstrConnectionString & "data source=" & AppSettings.xmlLoadedConnectionProfileList(0)("ServerName").InnerText & ";"
            ' UseTrusted picks Windows authentication. Otherwise, the stored user id and decrypted
            ' password go into the string.
            If CBool(AppSettings.xmlLoadedConnectionProfileList(0)("UseTrusted").InnerText) Then
                mstrConnectionString &= "integrated security=SSPI;persist security info=False;"
            Else
                mstrConnectionString = mstrConnectionString & "user id=" & AppSettings.xmlLoadedConnectionProfileList(0)("UserName").InnerText & ";"
                mstrConnectionString = mstrConnectionString & "password=" & AppSettings.Decrypt(AppSettings.xmlLoadedConnectionProfileList(0)("Password").InnerText, AppSettings.EncryptionKey) & ";"
            End If
            ProfileName = AppSettings.xmlLoadedConnectionProfileList(0).Attributes("name").InnerText
        End If

        Try
            ' Closes any earlier shared connection before replacing it, so a retry does not leave
            ' the old one open.
            If Not AppSettings.dbconn Is Nothing Then AppSettings.dbconn.Close()
            AppSettings.dbconn = New SqlConnection(mstrConnectionString)
            AppSettings.dbconn.Open()
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        ' Session-level setting, so later date literals on this shared connection are read as
        ' year-month-day.
        mcmd = New SqlCommand("SET DATEFORMAT ymd", AppSettings.dbconn)
        mcmd.ExecuteNonQuery()
        mcmd.Dispose()

        Try
            mcmd = New SqlCommand("SELECT [Password], [Rights] FROM [CodeUsers] WHERE [Username] = @Username", AppSettings.dbconn)
            mcmd.Parameters.AddWithValue("@Username", txtLogin.Text.Trim.ToLower)
            mdrUser = mcmd.ExecuteReader
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        If mdrUser.Read Then
            AppSettings.StrUserName = txtLogin.Text.Trim.ToLower
            msProfilePass = AppSettings.Decrypt(mdrUser("Password").ToString.Trim, AppSettings.EncryptionKey)
            mintUserRights = CInt(mdrUser("Rights"))
            ' Example: Rights=1 gives 1 And 2 = 0, so the flag is set. Rights=3 gives 2, so it
            ' stays False.
            If (mintUserRights And 2) <= 0 Then
                mflgCancel = True
            End If
            If txtPassword.Text.Trim = msProfilePass Then
                mflgCodesentOK = True
            End If
        End If

        If Not mdrUser Is Nothing Then
            mdrUser.Close()
        End If

        ' When the flag is False, whether no row was read or bit 2 is set, the "not found" message
        ' is shown.
        If Not mflgCancel Then
            mintPasswordAttempts += 1
            MessageBox.Show("User " & txtLogin.Text & " not found", "Code Library for .NET", MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtLogin.Focus()
            mflgCodesentOK = False
        ElseIf Not mflgCodesentOK Then
            mintPasswordAttempts += 1
            ' With the shared counter, this message appears only from the second failed attempt
            ' onward.
            If mintPasswordAttempts > 1 Then
                MessageBox.Show("Invalid password", "Code Library for .NET", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            txtPassword.Text = ""
            txtPassword.Focus()
            mflgCancel = False
        Else
            ' Bit 1 of Rights decides this flag. For example, Rights=1 gives True and Rights=2
            ' gives False.
            mblnConnected = IIf((mintUserRights And 1) > 0, True, False)
            Me.Close()
        End If

    End Sub


    Private Sub frmDownLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lblUsername.Text = AppSettings.objStrings.GetString("user")
        lblPassword.Text = AppSettings.objStrings.GetString("pass")
        btnOK.Text = AppSettings.objStrings.GetString("ok")
        btnCancel.Text = AppSettings.objStrings.GetString("cancel")

        If AppSettings.StrUserName = "" Then
            AppSettings.StrUserName = txtLogin.Text
        Else
            With Me
                .txtLogin.Text = AppSettings.StrUserName
            End With
        End If
        ' msProfilePass starts as "", so on a first open this only clears the password box.
        If AppSettings.StrUserName <> "" AndAlso msProfilePass IsNot Nothing Then txtPassword.Text = msProfilePass

        With Me
            .LoadProfile()
        End With

        ' Runs the KeyUp handler once with no event data, so the OK button starts enabled only if
        ' a user name is already filled in.
        Me.txtLogin_Validating(Me, Nothing)
    End Sub

    Private Sub frmDownLogin_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not mcmd Is Nothing Then mcmd.Dispose()

        If Not mdrUser Is Nothing Then
            mdrUser.Close()
        End If

        ' Only a completed login returns OK and keeps the shared connection open. Any other close
        ' shuts the connection.
        If mflgCancel AndAlso mflgCodesentOK Then
            Me.DialogResult = DialogResult.OK
        Else
            If Not AppSettings.dbconn Is Nothing Then
                AppSettings.dbconn.Close()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Wired to KeyUp despite its name. It reads only the text box, so a Nothing argument is
    ''' harmless.
    ''' </summary>
    Private Sub txtLogin_Validating(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLogin.KeyUp
        If txtLogin.Text.Trim.Length > 0 Then
            btnOK.Enabled = True
        Else
            btnOK.Enabled = False
        End If
    End Sub

End Class
