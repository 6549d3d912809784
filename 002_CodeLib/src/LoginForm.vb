Imports System.Data.SqlClient

Public Class LoginForm

    Private mflgCodesentOK As Boolean
    Private mflgCancel As Boolean
    Private mintPasswordAttempts As Integer
    Private mstrConnectionString As String
    Public ProfileName As String = ""
    Private mblnConnected As Boolean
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
        LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/ConnectionProfileList/item[@name='" & profile.ProfileName & "']")
        If LibraryConfig.ConfigNodes.Count > 0 Then
            mstrConnectionString = "initial catalog=CodeLib;Connect Timeout=20;"
            mstrConnectionString = mstrConnectionString & "data source=" & LibraryConfig.ConfigNodes(0)("ServerName").InnerText & ";"
            If CBool(LibraryConfig.ConfigNodes(0)("UseTrusted").InnerText) Then
                mstrConnectionString &= "integrated security=SSPI;persist security info=False;"
            Else
                mstrConnectionString = mstrConnectionString & "user id=" & LibraryConfig.ConfigNodes(0)("UserName").InnerText & ";"
                mstrConnectionString = mstrConnectionString & "password=" & LibraryConfig.DecryptString(LibraryConfig.ConfigNodes(0)("Password").InnerText, LibraryConfig.AppLabel) & ";"
            End If
            ProfileName = LibraryConfig.ConfigNodes(0).Attributes("name").InnerText
        End If

        Try
            LibraryConfig.Connection = New SqlConnection(mstrConnectionString)
            LibraryConfig.Connection.Open()
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        mcmd = New SqlCommand("SET DATEFORMAT ymd", LibraryConfig.Connection)
        mcmd.ExecuteNonQuery()
        mcmd.Dispose()

        Try
            mcmd = New SqlCommand("SELECT [Password], [Rights] FROM [CodeUsers] WHERE [Username] = @Username", LibraryConfig.Connection)
            mcmd.Parameters.AddWithValue("@Username", txtLogin.Text.Trim.ToLower)
            mdrUser = mcmd.ExecuteReader
        Catch ex As Exception
        End Try

        If mdrUser.Read Then
            LibraryConfig.LastError = txtLogin.Text.Trim.ToLower
            msProfilePass = LibraryConfig.DecryptString(mdrUser("Password").ToString.Trim, LibraryConfig.AppLabel)
            mintUserRights = CInt(mdrUser("Rights"))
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

        If Not mflgCancel Then
            mintPasswordAttempts += 1
            MessageBox.Show("User " & txtLogin.Text & " not found", "Code Library for .NET", MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtLogin.Focus()
            mflgCodesentOK = False
        ElseIf Not mflgCodesentOK Then
            mintPasswordAttempts += 1
            If mintPasswordAttempts > 1 Then
                MessageBox.Show("Invalid password", "Code Library for .NET", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            txtPassword.Text = ""
            txtPassword.Focus()
            mflgCancel = False
        Else
            mblnConnected = IIf((mintUserRights And 1) > 0, True, False)
            Me.Close()
        End If

    End Sub


    Private Sub LoadProfile(Optional ByVal sProfileName As String = "")
        cbProfileName.BeginUpdate()

        LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/ConnectionProfileList/item")
        cbProfileName.Items.Clear()

        Dim i As Integer

        For i = 0 To LibraryConfig.ConfigNodes.Count - 1
            If LibraryConfig.ConfigNodes(i).Attributes("name").InnerText.Trim <> "" Then
                Dim item As ProfileEntry = Nothing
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


    Private Sub frmDownLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lblUsername.Text = LibraryConfig.Store.GetText("user")
        lblPassword.Text = LibraryConfig.Store.GetText("pass")
        btnOK.Text = LibraryConfig.Store.GetText("ok")
        btnCancel.Text = LibraryConfig.Store.GetText("cancel")

        If LibraryConfig.LastError = "" Then
            LibraryConfig.LastError = txtLogin.Text
        Else
            With Me
                .txtLogin.Text = LibraryConfig.LastError
            End With
        End If
        If LibraryConfig.LastError <> "" AndAlso msProfilePass IsNot Nothing Then txtPassword.Text = msProfilePass

        With Me
            .LoadProfile()
        End With

        Me.txtLogin_Validating(Me, Nothing)
    End Sub

    Private Sub frmDownLogin_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not mcmd Is Nothing Then mcmd.Dispose()

        If Not mdrUser Is Nothing Then
            mdrUser.Close()
        End If

        If mflgCancel AndAlso mflgCodesentOK Then
            Me.DialogResult = DialogResult.OK
        Else
            If Not LibraryConfig.Connection Is Nothing Then
                LibraryConfig.Connection.Close()
            End If
        End If
    End Sub


    Private Sub btnProfile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnProfile.Click
        Dim f As New ConnectionProfilesForm
        AddOwnedForm(f)
        If f.ShowDialog = DialogResult.OK Then
            LoadProfile(LibraryConfig.DefaultSetting)
        End If
        f.Dispose()
    End Sub

    Private Sub txtLogin_Validating(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLogin.KeyUp
        If txtLogin.Text.Trim.Length > 0 Then
            btnOK.Enabled = True
        Else
            btnOK.Enabled = False
        End If
    End Sub

    Private Structure ProfileEntry
        Public ProfileName As String
        Public ServerName As String
        Public UserName As String

        Public Overrides Function ToString() As String
            Return ProfileName
        End Function
    End Structure

End Class
