#Region "Namespaces"

Imports System.ComponentModel
Imports System.Data.SqlClient

#End Region


''' <summary>
''' The form checks a username and password against the CodeUsers table over the shared
''' LibraryConfig connection. On first use it creates that table with one starting account, and it
''' remembers the last login name in the user settings. Closing the form ends the whole application
''' unless the login succeeded.
''' </summary>
Public Class LoginForm

    'This call is required by the Windows Form Designer.
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region " Login Dialog Code "

    ''' <summary>
    ''' Set by btnLogin_Click and read by ExitApplication when the form closes. The form closes
    ''' without shutting the application down only when both are True.
    ''' </summary>
    Private isLoggedIn As Boolean
    Private isUserFound As Boolean

    Private Sub btnLogin_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim PassWord As String
        Dim tableCreated As Boolean = False

        Try
            ' The command and reader are kept in shared LibraryConfig fields, so the reader stays
            ' open until it is closed after the checks below.
            LibraryConfig.Command = New SqlCommand("SELECT [Password], [Rights] FROM [CodeUsers] WHERE [Username] = @Username", LibraryConfig.Connection)
            LibraryConfig.Command.Parameters.AddWithValue("@Username", Me.txtLogin.Text.Trim().ToLower())

            LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()

        Catch ex As SqlException When ex.Number = 208
            ' Error 208 is SQL Server's invalid object name, raised here when CodeUsers does not
            ' exist yet. In its place the table, an index on Username and a starting account are
            ' created.
            Dim Query As String

            Query = _
            "CREATE TABLE [CodeUsers] (" & _
            "[ID] [int] IDENTITY (1, 1) NOT NULL PRIMARY KEY ," & _
            "[Username] [nvarchar] (30) COLLATE Chinese_Taiwan_Stroke_CI_AS NOT NULL," & _
            "[Password] [nvarchar] (30) COLLATE Chinese_Taiwan_Stroke_CI_AS," & _
            "[Rights] [int] NOT NULL DEFAULT 0," & _
            "[Logged] [bit] NOT NULL DEFAULT 0," & _
            "[Accessed] [datetime] NOT NULL DEFAULT GETDATE()," & _
            "[DateAdded] [datetime] NOT NULL DEFAULT GETDATE()" & _
            ")"

            LibraryConfig.Command = New SqlCommand(Query, LibraryConfig.Connection)
            LibraryConfig.Command.ExecuteNonQuery()

            If Not LibraryConfig.Command Is Nothing Then
                LibraryConfig.Command.Dispose()
            End If

            Query = "CREATE INDEX [CodeUsers_Username] ON [CodeUsers] (Username)"

            LibraryConfig.Command = New SqlCommand(Query, LibraryConfig.Connection)
            LibraryConfig.Command.ExecuteNonQuery()

            ' LastError and Counter carry the username and rights here, as the read path below
            ' sets them, so ExitApplication later updates the row by that username.
            LibraryConfig.LastError = "Admin"
            PassWord = ""
            LibraryConfig.Counter = 13


            Query = "INSERT [CodeUsers] (" & _
                    "[Username], [Password], [Rights]" & _
                        ") VALUES (" & _
                    "@Username, @Password, @Rights)"

            LibraryConfig.Command = New SqlCommand(Query, LibraryConfig.Connection)
            LibraryConfig.Command.Parameters.AddWithValue("@Username", LibraryConfig.LastError)
            ' The stored password is the empty string passed through EncryptString with AppLabel,
            ' and the read path decrypts it with the same key.
            LibraryConfig.Command.Parameters.AddWithValue("@Password", LibraryConfig.EncryptString(PassWord, LibraryConfig.AppLabel))
            LibraryConfig.Command.Parameters.AddWithValue("@Rights", LibraryConfig.Counter)
            LibraryConfig.Command.ExecuteNonQuery()

            If Not LibraryConfig.Command Is Nothing Then
                LibraryConfig.Command.Dispose()
            End If

            ' No reader was opened on this path, so the new account is checked inline. Typing
            ' Admin in any case with a blank or all-space password logs in.
            If (Me.txtLogin.Text.Trim().ToLower() = LibraryConfig.LastError.ToLower()) Then
                isUserFound = True

                If (Me.txtPassword.Text.Trim().ToLower() = PassWord) Then
                    isLoggedIn = True
                End If
            End If

            ' tableCreated stops the code below from reading the reader, which this path never
            ' opened.
            tableCreated = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Code Library for .NET", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End Try

        If (Not tableCreated AndAlso LibraryConfig.Reader.Read()) Then
            LibraryConfig.LastError = Me.txtLogin.Text.Trim().ToLower()
            PassWord = LibraryConfig.DecryptString(LibraryConfig.Reader("Password").ToString().Trim(), LibraryConfig.AppLabel)
            LibraryConfig.Counter = CInt(LibraryConfig.Reader("Rights"))

            ' The account counts as found only when bit value 2 of Rights is clear. Rights 13
            ' (binary 1101) gives 13 And 2 = 0, so it is found, while Rights 2 or 3 gives 2 and is
            ' reported as not found.
            If ((LibraryConfig.Counter And 2) <= 0) Then
                isUserFound = True
            End If

            ' Unlike the new-account check, this keeps the typed password's case and compares it
            ' with the decrypted stored value.
            If (Me.txtPassword.Text.Trim() = PassWord) Then
                isLoggedIn = True
            End If
        End If

        ' The reader is closed before any message box or the later UPDATE, because the shared
        ' connection is used again.
        If (Not LibraryConfig.Reader Is Nothing) Then
            LibraryConfig.Reader.Close()
        End If

        If (Not isUserFound) Then
            MessageBox.Show("User " & Me.txtLogin.Text & " not found", "Code Library for .NET", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.txtLogin.Focus()
            ' Clearing isLoggedIn means that closing the form now shuts the application down.
            isLoggedIn = False
            Exit Sub
        End If

        If (isLoggedIn) Then
            ' Only a successful login saves the trimmed name, which frmLogin_Load shows the next
            ' time the form opens.
            SaveSetting(LibraryConfig.Passphrase, "Settings", "Login", Me.txtLogin.Text.Trim())
            ' Close raises Closing, and ExitApplication then finds both flags True and records the
            ' login instead of exiting.
            Me.Close()
            Exit Sub
        End If

        MessageBox.Show("Invalid password", "Code Library for .NET", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Me.txtPassword.Text = ""
        Me.txtPassword.Focus()

        ' After a wrong password, resetting isUserFound makes a close shut the application down,
        ' and the next click looks the user up again.
        isUserFound = False

    End Sub


#End Region

#Region " Other Events "

    Private Sub frmLogin_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Defaults to Admin when no login has been saved, which matches the account made when the
        ' table is created.
        Me.txtLogin.Text = GetSetting(LibraryConfig.Passphrase, "Settings", "Login", "Admin")
        LoadProfile(LibraryConfig.DefaultSetting)
    End Sub

    ''' <summary>
    ''' A successful login marks the row Logged, stamps Accessed and returns, leaving the connection
    ''' open. Every other case closes the shared command, reader and connection and ends the
    ''' process.
    ''' </summary>
    Private Sub ExitApplication(ByVal sender As Object, ByVal e As EventArgs)
        If (isUserFound) Then
            If (isLoggedIn) Then
                Dim Query As String

                Query = "UPDATE [CodeUsers] SET [Accessed] = @Accessed, [Logged] = 1 WHERE [Username] = @Username"

                LibraryConfig.Command = New SqlCommand(Query, LibraryConfig.Connection)
                ' Accessed is sent as invariant-format text rather than as a DateTime value.
                LibraryConfig.Command.Parameters.AddWithValue("@Accessed", DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
                LibraryConfig.Command.Parameters.AddWithValue("@Username", LibraryConfig.LastError)
                LibraryConfig.Command.ExecuteNonQuery()

                If Not LibraryConfig.Command Is Nothing Then
                    LibraryConfig.Command.Dispose()
                End If

                Return
            End If
        End If

        If Not LibraryConfig.Command Is Nothing Then
            LibraryConfig.Command.Dispose()
        End If

        If Not LibraryConfig.Reader Is Nothing Then
            LibraryConfig.Reader.Close()
        End If

        If Not LibraryConfig.Connection Is Nothing Then
            LibraryConfig.Connection.Close()
        End If

        ' Mono's Application.Exit closes and disposes each form before it raises the next one's
        ' Closing, so MainForm's finds its WaitForm disposed and fails. End comes whatever it does,
        ' with MainForm (the owner) disposed first: Mono finalizes the forms left at End on another
        ' thread, where they fail.
        Try
            Application.Exit()
        Finally
            Me.Owner.Dispose()
            End
        End Try

    End Sub

    Private Sub frmLogin_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtLogin.KeyUp
        ' OK is enabled only while the trimmed login text is non-empty, so the button cannot
        ' submit a blank name.
        If (Me.txtLogin.Text.Trim().Length > 0) Then
            Me.btnOK.Enabled = True
        Else
            Me.btnOK.Enabled = False
        End If

    End Sub

    Private Sub frmLogin_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        ' Mono's Application.Exit raises Closing again on every open form, this one too.
        RemoveHandler MyBase.Closing, AddressOf frmLogin_Closing
        ExitApplication(Me, Nothing)

    End Sub

    ''' <summary>
    ''' Rebuilds the profile combo from the ConnectionProfileList items in the config, skipping
    ''' items whose name attribute is blank. It then selects sProfileName by its text when one is
    ''' given.
    ''' </summary>
    Private Sub LoadProfile(Optional ByVal sProfileName As String = "")
        cbProfileName.BeginUpdate()

        LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/ConnectionProfileList/item")
        cbProfileName.Items.Clear()

        Dim i As Integer

        For i = 0 To LibraryConfig.ConfigNodes.Count - 1
            If LibraryConfig.ConfigNodes(i).Attributes("name").InnerText.Trim <> "" Then
                Dim item As ProfileEntry = Nothing
                ' item is a structure, so With works on the local value, and Items.Add stores a
                ' boxed copy of it.
                With item
                    .ProfileName = LibraryConfig.ConfigNodes(i).Attributes("name").InnerText

                    .ServerName = LibraryConfig.ConfigNodes(i)("ServerName").InnerText
                    .UserName = LibraryConfig.ConfigNodes(i)("UserName").InnerText

                    cbProfileName.Items.Add(item)
                End With
            End If
        Next

        If sProfileName <> "" Then
            cbProfileName.Text = sProfileName
        End If

        With cbProfileName
            .EndUpdate()
        End With

    End Sub


    Private Sub btnProfile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnProfile.Click
        Dim f As New ConnectionProfilesForm
        AddOwnedForm(f)
        ' Profiles are reloaded only after OK, so edits made in the profiles form show in the
        ' combo, and the form is disposed either way.
        If f.ShowDialog = DialogResult.OK Then
            LoadProfile(LibraryConfig.DefaultSetting)
        End If
        f.Dispose()
    End Sub

    ''' <summary>
    ''' ToString returns ProfileName, so the combo box shows that name for each entry.
    ''' </summary>
    Private Structure ProfileEntry
        Public ProfileName As String
        Public ServerName As String
        Public UserName As String

        Public Overrides Function ToString() As String
            Return ProfileName
        End Function
    End Structure

#End Region

End Class
