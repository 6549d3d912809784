''' <summary>
''' Adds a user to the CodeUsers table or edits one, and mirrors the change into the ListViewEx
''' passed to the constructor. The caption decides the mode: "Edit User" means edit, and anything
''' else means add. In edit mode, Load reads the user's Rights bit mask into the checkboxes and
''' records the selected row's name. OK rebuilds the mask, rejects a login that is already taken,
''' and runs an UPDATE or INSERT through the shared LibraryConfig.Command on
''' LibraryConfig.Connection, which must already be open. It then re-adds the list row and closes.
''' </summary>
Public Class EditUserForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The list view is kept so that OK can read the selected row and add its replacement; in edit
    ''' mode a row must be selected, because both Load and OK index SelectedItems(0).
    ''' </summary>
    Sub New(ByVal Sender As UtilityLibrary.WinControls.ListViewEx)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        ' store reference when created
        ListViewSender = Sender

    End Sub

    Private strSQL As String
    Private ListViewSender As UtilityLibrary.WinControls.ListViewEx
    ''' <summary>
    ''' The name of the selected row at load time; OK skips the duplicate check while the login
    ''' still matches it, so keeping a user's own name is not rejected.
    ''' </summary>
    Private lastUsername As String


    Private Sub AddEditUser_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Me.Text = "Edit User" Then

            ' hide password field as it doesn't need changing
            Me.lblPassword.Visible = False
            Me.txtPassword.Visible = False

            ' Each box moves up by the hidden field's height plus a 10-pixel gap, and the form
            ' shrinks by the same amount, so no empty space is left.
            Me.cbChange.Top -= Me.txtPassword.Height + 10
            Me.cbDisabled.Top -= Me.txtPassword.Height + 10
            Me.cbReadOnly.Top -= Me.txtPassword.Height + 10
            Me.cbAdmin.Top -= Me.txtPassword.Height + 10

            ' resize window
            Me.Height -= Me.txtPassword.Height + 10

            ' get user details
            strSQL = "SELECT [Rights] FROM [CodeUsers] WHERE [Username] = '" & Me.txtLogin.Text.Trim.Replace("'", "''") & "'"

            LibraryConfig.Command = New SqlClient.SqlCommand(strSQL, LibraryConfig.Connection)
            Dim iRights As Object = LibraryConfig.Command.ExecuteScalar()
            Dim iUserRights As Integer

            ' convert Object to Integer
            iUserRights = CInt(iRights)

            ' Rights is a bit mask: 1 read-write, 2 disabled, 4 may change password, 8
            ' administrator; the read-only and change boxes show the inverse of their bits, so 13
            ' (8+4+1) leaves both clear, checks admin and leaves disabled clear.
            If (iUserRights And 1) > 0 Then
                ' has Read-Write access
                Me.cbReadOnly.Checked = False
            Else
                Me.cbReadOnly.Checked = True
            End If

            If (iUserRights And 4) > 0 Then
                ' can change password
                Me.cbChange.Checked = False
            Else
                Me.cbChange.Checked = True
            End If

            If (iUserRights And 2) > 0 Then
                ' is disabled
                Me.cbDisabled.Checked = True
            Else
                Me.cbDisabled.Checked = False
            End If

            If (iUserRights And 8) > 0 Then
                ' is an administrator
                Me.cbAdmin.Checked = True
            Else
                Me.cbAdmin.Checked = False
            End If

            If Not LibraryConfig.Command Is Nothing Then LibraryConfig.Command.Dispose()

            ' enable Save button
            Me.btnOK.Enabled = True

            lastUsername = ListViewSender.SelectedItems.Item(0).Text

        End If

    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim userID As Integer
        Dim rights As String
        Dim UserRights As Integer

        ' Rebuilds the mask as the inverse of Load: read-only clear, change clear and disabled
        ' checked gives 1+4+2 = 7.
        If Me.cbReadOnly.Checked = False Then UserRights = UserRights + 1
        If Not cbChange.Checked Then UserRights = UserRights + 4
        If Me.cbDisabled.Checked Then UserRights = UserRights + 2
        If Me.cbAdmin.Checked Then UserRights = UserRights + 8

        Dim newItem As ListViewItem
        Dim success As Boolean = True
        ' Text for the fourth column; edit mode replaces it with the selected row's value, while
        ' an added user shows the current date and time.
        Dim username As String = DateTime.Now.ToString()

        ' check if user already exists
        If Not lastUsername = Me.txtLogin.Text.Trim Then
            strSQL = "SELECT [Rights] FROM [CodeUsers] WHERE [Username] = '" & Me.txtLogin.Text.Trim.Replace("'", "''") & "'"

            LibraryConfig.Command = New SqlClient.SqlCommand(strSQL, LibraryConfig.Connection)
            ' Any returned value means the login is taken; success stays False, so nothing is
            ' written and the form stays open.
            If Not LibraryConfig.Command.ExecuteScalar Is Nothing Then

                MessageBox.Show("User " & Me.txtLogin.Text.Trim & " already exists", "Code Library for .NET", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Me.txtLogin.Focus()
                success = False
            End If
        End If

        If Me.Text = "Edit User" Then
            If success Then
                Dim item As ListViewItem = ListViewSender.SelectedItems(0)

                userID = CInt(item.Tag)

                ' update user account
                strSQL = "UPDATE [CodeUsers] SET [Username] = '" & _
                Me.txtLogin.Text.Trim.Replace("'", "''") & _
                "', [Rights] = " & _
                UserRights & _
                " WHERE [ID] = " & _
                userID & _
                ""

                ' remove item from ListView
                item = ListViewSender.SelectedItems(0)

                ' keep the remaining column values
                rights = item.SubItems(2).Text
                username = item.SubItems(3).Text
                item.Remove()

                If Not LibraryConfig.Command Is Nothing Then LibraryConfig.Command.Dispose()

                LibraryConfig.Command = New SqlClient.SqlCommand(strSQL, LibraryConfig.Connection)
                LibraryConfig.Command.ExecuteNonQuery()
            End If

        Else

            If success Then
                Dim iNewUser(6) As String
                iNewUser(0) = "INSERT [CodeUsers] ([Username], [Password], [Rights]) VALUES ('"
                iNewUser(1) = Me.txtLogin.Text.Trim.Replace("'", "''")
                iNewUser(2) = "', '"
                ' The password is stored encrypted, with AppLabel passed as the second argument.
                iNewUser(3) = LibraryConfig.EncryptString(Me.txtPassword.Text.Trim, LibraryConfig.AppLabel)
                iNewUser(4) = "', "
                iNewUser(5) = UserRights
                ' SELECT @@IDENTITY makes ExecuteScalar return the new row's ID, which becomes the
                ' item's Tag, just as edited rows carry the ID that the UPDATE uses.
                iNewUser(6) = "); SELECT @@IDENTITY;"

                strSQL = String.Concat(iNewUser)

                If Not LibraryConfig.Command Is Nothing Then LibraryConfig.Command.Dispose()

                LibraryConfig.Command = New SqlClient.SqlCommand(strSQL, LibraryConfig.Connection)
                userID = CInt(LibraryConfig.Command.ExecuteScalar())
            End If

        End If

        If Not LibraryConfig.Command Is Nothing Then LibraryConfig.Command.Dispose()

        If success Then
            ' create new entry
            newItem = ListViewSender.Items.Add(Me.txtLogin.Text.Trim)

            If (UserRights And 1) > 0 Then
                newItem.SubItems.Add("Read-Write")
            Else
                newItem.SubItems.Add("Read-Only")
            End If

            newItem.SubItems.Add(rights)
            newItem.SubItems.Add(username)
            newItem.Tag = userID

            ' Image 1 marks disabled accounts and image 0 active ones.
            If (UserRights And 2) > 0 Then
                ' disabled
                newItem.ImageIndex = 1
            Else
                newItem.ImageIndex = 0
            End If

            newItem = Nothing

            Me.Close()
        End If

    End Sub

    Private Sub txtPassword_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtLogin.KeyUp, txtPassword.KeyUp
        ' Handles both text boxes, but only the login decides whether Save is enabled; the
        ' password may be left blank.
        If Me.txtLogin.Text.Trim.Length > 0 Then
            Me.btnOK.Enabled = True
        Else
            Me.btnOK.Enabled = False
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

End Class
