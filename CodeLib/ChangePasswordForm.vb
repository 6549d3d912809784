' Dialog that stores a new password, encrypted with LibraryConfig.EncryptString, for the user
' named in lblUser in the CodeUsers table, using the shared LibraryConfig connection and command.
' On load it sets the form icon and, for anyone but admin, hides the old-password row. On OK,
' admin must first pass a query that matches the old password; other users go straight to the
' match check. The update runs and the form closes only when the new and verify entries agree.
Imports System.Data.SqlClient

Public Class ChangePasswordForm
    Dim szsSQL As String

    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub ChangePW_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set form's icon
        ' The form keeps a copy of the icon, so the handle made by GetHicon can be destroyed.
        Dim hIcon As IntPtr = MainForm.GetBitmap("Key").GetHicon()
        Dim tmpIcon As System.Drawing.Icon = System.Drawing.Icon.FromHandle(hIcon)
        Try
            Me.Icon = CType(tmpIcon.Clone(), System.Drawing.Icon)
        Finally
            tmpIcon.Dispose()
            Try
                DestroyIcon(hIcon)
            Catch ex As Exception
                ' No user32 here (Mono): the handle is left to the runtime.
            End Try
        End Try

        ' The name is trimmed and lowercased, so " Admin " counts as admin. Each control moves up
        ' by the hidden box's height plus a 10-pixel gap, and the form shrinks by the same amount;
        ' a 20-pixel box gives a 30-pixel shift, leaving no blank row.
        If lblUser.Text.ToLower().Trim() <> "admin" Then
            lblOld.Visible = False
            txtOld.Visible = False
            lblNew.Top -= txtOld.Height + 10
            lblVerify.Top -= txtOld.Height + 10
            txtNew.Top -= txtOld.Height + 10
            txtVerify.Top -= txtOld.Height + 10

            Me.Height -= txtOld.Height + 10
        End If
    End Sub

    Private Sub ChangePassword(ByVal Sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        If lblUser.Text.ToLower().Trim() = "admin" Then
            szsSQL = "SELECT [Rights] FROM [CodeUsers] WHERE [Username] = @Username AND [Password] = @Password"
            LibraryConfig.Command = New SqlCommand(szsSQL, LibraryConfig.Connection)
            LibraryConfig.Command.Parameters.AddWithValue("@Username", Me.lblUser.Text.Trim())
            LibraryConfig.Command.Parameters.AddWithValue("@Password", LibraryConfig.EncryptString(Me.txtOld.Text.Trim(), LibraryConfig.AppLabel))
            ' ExecuteScalar returns Nothing when no row matches both the name and the encrypted
            ' old password, so a wrong password ends the handler here without any update.
            If LibraryConfig.Command.ExecuteScalar() Is Nothing Then
                MessageBox.Show("Invalid password", "Code Library for .NET", MessageBoxButtons.OK, MessageBoxIcon.Information)
                txtOld.Text = ""
                txtOld.Focus()
                If Not LibraryConfig.Command Is Nothing Then
                    LibraryConfig.Command.Dispose()
                End If
                Return
            End If

            If Not LibraryConfig.Command Is Nothing Then
                LibraryConfig.Command.Dispose()
            End If
        End If

        ' Both entries are trimmed before comparing, just as the new value is trimmed before
        ' encryption, so leading or trailing spaces never become part of the password.
        If txtNew.Text.Trim() = txtVerify.Text.Trim() Then
            szsSQL = "UPDATE [CodeUsers] SET [Password] = @Password WHERE [Username] = @Username"
            LibraryConfig.Command = New SqlCommand(szsSQL, LibraryConfig.Connection)
            LibraryConfig.Command.Parameters.AddWithValue("@Password", LibraryConfig.EncryptString(txtNew.Text.Trim(), LibraryConfig.AppLabel))
            LibraryConfig.Command.Parameters.AddWithValue("@Username", lblUser.Text.ToLower().Trim())
            LibraryConfig.Command.ExecuteNonQuery()
            If Not LibraryConfig.Command Is Nothing Then
                LibraryConfig.Command.Dispose()
            End If

            MessageBox.Show("The " & lblUser.Text & "'s password has been successfully changed.", "Code Library for .NET", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Close()
        Else
            ' On a mismatch nothing is written, and both boxes are cleared so the user types the
            ' password twice again.
            Dim nomatch As DialogResult = MessageBox.Show("The passwords do not match", "Code Library for .NET", MessageBoxButtons.OK, MessageBoxIcon.Information)
            txtNew.Text = ""
            txtVerify.Text = ""
            txtNew.Focus()
        End If
    End Sub

    Private Sub CancelPassword(ByVal Sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        ' Cancel closes the form without sending anything to the database.
        Me.Close()
    End Sub
End Class
