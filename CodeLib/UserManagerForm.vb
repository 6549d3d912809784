' Manages the user accounts stored in the CodeUsers table by listing them in lvUsers and offering
' add, edit, delete, password reset and close through a right-click menu. On load the form reads
' every CodeUsers row into the list and stores each user's ID in the row's Tag, which the delete
' handler later reads to build its statement. Add and edit pass the list itself to EditUserForm,
' and a double-click routes to the edit handler. All database work goes through the shared
' LibraryConfig connection, command and reader fields, so that connection must be open before the
' form loads.
Imports System.Data.SqlClient

Partial Public Class UserManagerForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        AddHandler MyBase.Load, AddressOf frmUserMgr_Load
        ' The list's shortcut menu is the form's only command surface; lvUsers_MouseUp enables
        ' commands 1, 2 and 4 when a row is under the mouse.
        _popupMenu = New Crownwood.Magic.Menus.PopupMenu()
        ' The two arrays are parallel, and index i of each builds one menu command. The "-"
        ' entries get no click handler. Edit, Delete and Reset Password land at indexes 1, 2 and
        ' 4, which lvUsers_MouseUp toggles, so reordering these arrays breaks that toggling.
        Dim captions() As String = {"Add User...", "Edit User...", "Delete User", "-", "Reset Password...", "-", "Close"}
        Dim handlers() As EventHandler = {AddressOf AddUser_Click, AddressOf EditUser_Click, AddressOf DeleteUser_Click, Nothing, AddressOf resetPwd_Click, Nothing, AddressOf CloseUserMgr_Click}
        For i As Integer = 0 To captions.Length - 1
            Dim cmd As New Crownwood.Magic.Menus.MenuCommand(captions(i))
            If handlers(i) IsNot Nothing Then AddHandler cmd.Click, handlers(i)
            _popupMenu.MenuCommands.Add(cmd)
        Next
        AddHandler lvUsers.MouseUp, AddressOf lvUsers_MouseUp
        AddHandler lvUsers.DoubleClick, AddressOf cmEdit_Click
    End Sub

    Friend _popupMenu As Crownwood.Magic.Menus.PopupMenu = Nothing

    ''' <summary>
    ''' Only a right click opens the menu, and hit-testing the click point decides whether the row
    ''' commands are usable.
    ''' </summary>
    Private Sub lvUsers_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim listview As ListView = sender
            lvUsers.GetItemAt(e.X, e.Y)

            If lvUsers.GetItemAt(e.X, e.Y) Is Nothing Then
                _popupMenu.MenuCommands(1).Enabled = False
                _popupMenu.MenuCommands(2).Enabled = False
                _popupMenu.MenuCommands(4).Enabled = False
            Else
                _popupMenu.MenuCommands(1).Enabled = True
                _popupMenu.MenuCommands(2).Enabled = True
                _popupMenu.MenuCommands(4).Enabled = True
            End If

            ' TrackPopup is given screen coordinates, so the list-relative click point is
            ' converted first.
            _popupMenu.TrackPopup(listview.PointToScreen(New Point(e.X, e.Y)))
        End If
    End Sub

    ''' <summary>
    ''' The user count is refreshed after the dialog closes, so any row the dialog added to lvUsers
    ''' is counted.
    ''' </summary>
    Private Sub AddUser_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim f As New EditUserForm(lvUsers)
        f.Text = "Add User"
        f.ShowDialog()
        f.Dispose()
        StatusBarPanel1.Text = lvUsers.Items.Count.ToString + " Users"
    End Sub

    ''' <summary>
    ''' This acts on the focused row rather than the selected one. The ToLower comparison protects
    ''' "Admin" and "ADMIN" alike.
    ''' </summary>
    Private Sub DeleteUser_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim listView As ListViewItem = lvUsers.FocusedItem
        If Not listView Is Nothing Then

            If listView.SubItems(0).Text.ToLower = "admin" Then
                MessageBox.Show("Cannot delete the Admin user.", "Code Library for .NET", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                Dim ds As DialogResult
                ' Button2 makes No the default answer.
                ds = MessageBox.Show("Are you sure you want to delete?", "Code Library for .NET", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                Select Case ds
                    Case DialogResult.Yes
                        ' The Tag holds the ID set at load, so a Tag of 7 gives "DELETE FROM
                        ' [CodeUsers] WHERE ID = 7".
                        Dim sDelete As String = "DELETE FROM [CodeUsers] WHERE ID = " & CInt(listView.Tag) & ""
                        LibraryConfig.Command = New SqlCommand(sDelete, LibraryConfig.Connection)
                        LibraryConfig.Command.ExecuteNonQuery()
                        If Not LibraryConfig.Command Is Nothing Then
                            LibraryConfig.Command.Dispose()
                        End If
                        ' The row is removed only after ExecuteNonQuery returns, so if that call
                        ' throws, the list keeps the row.
                        listView.Remove()
                        StatusBarPanel1.Text = lvUsers.Items.Count.ToString + " Users"
                End Select
            End If
        End If
    End Sub

    Private Sub EditUser_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' EditUserForm saves to the selected row, so the name shown comes from that row too.
        Dim listView As ListViewItem = Nothing
        If lvUsers.SelectedItems.Count > 0 Then listView = lvUsers.SelectedItems(0)
        If Not listView Is Nothing Then
            ' Like delete, editing refuses the admin account in any letter case.
            If listView.SubItems(0).Text.ToLower = "admin" Then
                MessageBox.Show("Cannot edit the Admin user.", "Code Library for .NET", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                Dim f As New EditUserForm(lvUsers)
                f.Text = "Edit User"
                f.txtLogin.Text = listView.SubItems(0).Text
                f.ShowDialog()
                f.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' SubItems(0) is the username, which the edit, delete and reset handlers all read.
    ''' </summary>
    Private Sub frmUserMgr_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lvItem As ListViewItem
        Dim rights As Integer
        lvUsers.Items.Clear()

        Dim str As String = "SELECT [ID], [Username], [Rights], [Logged], [Accessed] FROM [CodeUsers]"
        LibraryConfig.Command = New SqlCommand(str, LibraryConfig.Connection)
        LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader

        Try
        While LibraryConfig.Reader.Read()
            lvItem = lvUsers.Items.Add(LibraryConfig.Reader("Username").ToString)
            rights = CInt(LibraryConfig.Reader("Rights"))
            ' Rights is a bit set where bit 1 selects the Read-Write label and bit 2 selects image
            ' 1. For example, 3 gives Read-Write with image 1, and 2 gives Read-Only with image 1.
            If (rights And 1) > 0 Then
                lvItem.SubItems.Add("Read-Write")
            Else
                lvItem.SubItems.Add("Read-Only")
            End If

            ' A true Logged value shows "Yes", and any other value leaves the cell blank.
            lvItem.SubItems.Add(IIf(CBool(LibraryConfig.Reader("Logged")), "Yes", "").ToString)
            lvItem.SubItems.Add(LibraryConfig.Reader("Accessed").ToString)
            lvItem.Tag = CInt(LibraryConfig.Reader("ID"))
            If (rights And 2) > 0 Then
                lvItem.ImageIndex = 1
            Else
                lvItem.ImageIndex = 0
            End If
            lvItem = Nothing
        End While
        StatusBarPanel1.Text = lvUsers.Items.Count.ToString + " Users"
        Finally
        ' Closing the shared reader even after a failed row frees the connection for later
        ' commands.
        If Not LibraryConfig.Reader Is Nothing Then LibraryConfig.Reader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' There is no admin guard here, so the admin password can also be reset. The dialog receives
    ''' only the displayed username.
    ''' </summary>
    Private Sub resetPwd_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim listView As ListViewItem = lvUsers.FocusedItem
        If Not listView Is Nothing Then
            Dim f As New ChangePasswordForm
            f.lblUser.Text = listView.SubItems(0).Text
            f.ShowDialog()
            f.Dispose()
        End If
    End Sub

    Private Sub CloseUserMgr_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub cmEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' EditUser_Click ignores its arguments and reads the current selection itself.
        EditUser_Click(Me, Nothing)
    End Sub

End Class
