' Lets the user pick, create, edit, delete and mark connection profiles kept as item elements
' under /CodeLib/ConnectionProfileList in the shared LibraryConfig XML document, then builds a
' connection string from the chosen one. fillList rebuilds the ListView from that document and
' runs again after each change, so the list follows the XML. The Delete and Default handlers save
' the document to LibraryConfig.ConfigPath. Buttons and the right-click menu share the same
' handlers, which read the first selected row. Opening a profile sets connString and DialogResult
' OK.
Imports System.Xml
Imports Crownwood.Magic.Menus

Public Class ConnectionProfilesForm

    ''' <summary>
    ''' Set only by btnOpen_Click; it stays Nothing if no profile was opened, so callers should
    ''' check DialogResult first.
    ''' </summary>
    Private _connString As String
    ''' <summary>
    ''' Command order matters here, because ListView1_MouseDown toggles the commands at indexes 0,
    ''' 2, 4 and 6.
    ''' </summary>
    Friend _popupMenu As PopupMenu = Nothing

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Load is wired here rather than with Handles, so the menu and the button handlers are
        ' attached only once the form loads.
        AddHandler Me.Load, AddressOf ConnectionProfilesForm_Load
    End Sub

    ''' <summary>
    ''' Fills the list from the config and builds the list's shortcut menu. The commands at the even
    ''' indexes need a profile under the mouse (ListView1_MouseDown enables them); New and the
    ''' separators stay as they are.
    ''' </summary>
    Private Sub ConnectionProfilesForm_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        fillList()

        _popupMenu = New PopupMenu()
        ' The two arrays are parallel, so index i matches in both; a "-" entry pairs with Nothing
        ' and gets no Click handler.
        Dim captions() As String = {"Open", "New", "Edit", "-", "Delete", "-", "Default"}
        Dim handlers() As EventHandler = {AddressOf btnOpen_Click, AddressOf btnNew_Click, AddressOf btnEdit_Click, Nothing, AddressOf btnDelete_Click, Nothing, AddressOf btnDefault_Click}
        For i As Integer = 0 To captions.Length - 1
            Dim cmd As New MenuCommand(captions(i))
            If handlers(i) IsNot Nothing Then AddHandler cmd.Click, handlers(i)
            _popupMenu.MenuCommands.Add(cmd)
        Next

        ' btnOpen is left out because its Handles clause already binds it; adding it here would
        ' run Open twice per click.
        AddHandler btnNew.Click, AddressOf btnNew_Click
        AddHandler btnEdit.Click, AddressOf btnEdit_Click
        AddHandler btnDelete.Click, AddressOf btnDelete_Click
        AddHandler btnDefault.Click, AddressOf btnDefault_Click
        AddHandler ListView1.MouseDown, AddressOf ListView1_MouseDown
    End Sub

    Public ReadOnly Property connString() As String
        Get
            Return _connString
        End Get
    End Property

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' With no argument the dialog creates a profile; its ProfileName reselects that profile
        ' after the reload.
        Dim f As New ConnectionDialog()
        If f.ShowDialog() = DialogResult.OK Then
            fillList(f.ProfileName)
        End If
        f.Dispose()
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Passes the name from the first column of the first selected row.
        Dim f As New ConnectionDialog(ListView1.SelectedItems(0).SubItems(0).Text)
        If f.ShowDialog() = DialogResult.OK Then
            fillList(f.ProfileName)
        End If
        f.Dispose()
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        ' The four selection-dependent buttons are always switched together; fillList calls this
        ' after rebuilding to resync them.
        If ListView1.SelectedItems Is Nothing OrElse ListView1.SelectedItems.Count = 0 Then
            btnEdit.Enabled = False
            btnDelete.Enabled = False
            btnOpen.Enabled = False
            btnDefault.Enabled = False
            Return
        End If

        btnEdit.Enabled = True
        btnDelete.Enabled = True
        btnOpen.Enabled = True
        btnDefault.Enabled = True
    End Sub
    ''' <summary>
    ''' When profileName is non-empty, the row whose name attribute equals it exactly is selected.
    ''' </summary>
    Private Sub fillList(Optional ByVal profileName As String = "")
        ListView1.BeginUpdate()
        Dim findProfiles As XmlNode = LibraryConfig.ConfigNode
        ' The shared ConfigNodes is overwritten here and by other handlers, so its contents are
        ' valid only right after the SelectNodes that set it.
        LibraryConfig.ConfigNodes = findProfiles.SelectNodes("/CodeLib/ConnectionProfileList/item")
        ListView1.Items.Clear()

        For n As Integer = 0 To LibraryConfig.ConfigNodes.Count - 1

            ' Items with a blank or whitespace-only name, such as name=" ", get no row.
            If LibraryConfig.ConfigNodes.Item(n).Attributes("name").InnerText.Trim = "" Then Continue For

            Dim item As System.Windows.Forms.ListViewItem
            ' Columns are name, ServerName and UserName, then the Yes flag below; each item needs
            ' name and selected attributes and ServerName and UserName children.
            item = ListView1.Items.Add(LibraryConfig.ConfigNodes.Item(n).Attributes("name").InnerText)
            item.SubItems.Add(LibraryConfig.ConfigNodes.Item(n).Item("ServerName").InnerText)
            item.SubItems.Add(LibraryConfig.ConfigNodes.Item(n).Item("UserName").InnerText)

            If profileName <> "" Then
                If (LibraryConfig.ConfigNodes.Item(n).Attributes("name").InnerText = profileName) Then
                    item.Selected = True
                End If
            End If

            ' The profile matching DefaultSetting, which is set when a profile is opened, is brown
            ' with image 0; all others are gray with image 1.
            If LibraryConfig.DefaultSetting = LibraryConfig.ConfigNodes.Item(n).Attributes("name").InnerText Then
                item.ForeColor = Color.Brown
                item.ImageIndex = 0
            Else
                item.ForeColor = Color.Gray
                item.ImageIndex = 1
            End If

            ' Shows "Yes" in the fourth column for selected="1"; btnDefault_Click maintains this
            ' flag.
            If LibraryConfig.ConfigNodes(n).Attributes("selected").InnerText = "1" Then
                item.SubItems.Add("Yes")
            Else
                item.SubItems.Add("")
            End If
        Next

        ListView1_SelectedIndexChanged(Me, Nothing)
        ' Runs between BeginUpdate and EndUpdate, so the rebuild repaints once rather than per
        ' row.
        btnOpen.Focus()
        ListView1.EndUpdate()
    End Sub


    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim s As String = "Are you sure you want to delete " & vbCrLf
        With ListView1.SelectedItems
            ' Button2 makes No the default, so pressing Enter does not delete.
            Dim result As DialogResult = MessageBox.Show(s + .Item(0).SubItems(0).Text + " Profile?", _
                                            "Confirm Profile Delete", MessageBoxButtons.YesNo, _
                                            MessageBoxIcon.Question, _
                                            MessageBoxDefaultButton.Button2)
            If result = DialogResult.Yes Then
                ' The name goes through XPathLiteral before entering the predicate; every item
                ' with that name is removed, not just the first.
                LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/ConnectionProfileList/item[@name=" _
                + LibraryConfig.XPathLiteral(ListView1.SelectedItems(0).SubItems(0).Text) + "]")

                For n As Integer = 0 To LibraryConfig.ConfigNodes.Count - 1
                    LibraryConfig.ConfigNodes.Item(n).ParentNode.RemoveChild(LibraryConfig.ConfigNodes.Item(n))
                Next

                ' Saves before removing the row, so the list matches the file without a full
                ' reload.
                LibraryConfig.ConfigDocument.Save(LibraryConfig.ConfigPath)
                ListView1.SelectedItems(0).Remove()
            End If
        End With
    End Sub

    Private Sub ListView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button <> Windows.Forms.MouseButtons.Right Then Return

        Dim item As ListViewItem
        Dim listView As ListView = sender
        item = ListView1.GetItemAt(e.X, e.Y)

        ' Right-clicking empty space disables Open, Edit, Delete and Default, leaving only New
        ' usable.
        If item Is Nothing Then
            With _popupMenu
                .MenuCommands(0).Enabled = False
                .MenuCommands(2).Enabled = False
                .MenuCommands(4).Enabled = False
                .MenuCommands(6).Enabled = False
            End With
        Else
            With _popupMenu
                .MenuCommands(0).Enabled = True
                .MenuCommands(2).Enabled = True
                .MenuCommands(4).Enabled = True
                .MenuCommands(6).Enabled = True
            End With
        End If

        ' e.X and e.Y are client coordinates of the list, converted here to screen coordinates for
        ' TrackPopup.
        Me._popupMenu.TrackPopup(listView.PointToScreen(New System.Drawing.Point(e.X, e.Y)))
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click

        With LibraryConfig.ConfigNode
            LibraryConfig.ConfigNodes = .SelectNodes("/CodeLib/ConnectionProfileList/item[@name=" _
            + LibraryConfig.XPathLiteral(ListView1.SelectedItems(0).SubItems(0).Text) + "]")

            ' If no item matches, no string is built and the form stays open.
            If LibraryConfig.ConfigNodes.Count > 0 Then
                ' Example: server SRV1 with a trusted connection gives "initial
                ' catalog=CodeLib;Connect Timeout=20;data source=SRV1;integrated
                ' security=SSPI;persist security info=False;".
                _connString = "initial catalog=CodeLib;Connect Timeout=20;"
                _connString &= "data source=" & LibraryConfig.ConfigNodes(0)("ServerName").InnerText & ";"
                ' UseTrusted must hold text that CBool accepts, such as True or False; other text
                ' makes the conversion throw.
                If CBool(LibraryConfig.ConfigNodes(0)("UseTrusted").InnerText) Then
                    _connString &= "integrated security=SSPI;persist security info=False;"
                Else
                    _connString &= "user id=" & LibraryConfig.ConfigNodes(0)("UserName").InnerText & ";"
                    _connString &= "password=" & LibraryConfig.DecryptString(LibraryConfig.ConfigNodes(0)("Password").InnerText, _
                                        LibraryConfig.AppLabel) & ";"
                End If
                ' Marks the opened profile as DefaultSetting, which fillList draws in brown;
                ' nothing is saved here.
                LibraryConfig.DefaultSetting = LibraryConfig.ConfigNodes(0).Attributes("name").InnerText
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        End With
    End Sub

    Private Sub btnDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The matching profile's selected flag toggles and every other item's flag is set to "0",
        ' so clicking Default on an already marked profile unmarks it.
        LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/ConnectionProfileList/item")
        For n As Integer = 0 To LibraryConfig.ConfigNodes.Count - 1
            If ListView1.SelectedItems(0).SubItems(0).Text = LibraryConfig.ConfigNodes(n).Attributes("name").InnerText Then
                If LibraryConfig.ConfigNodes(n).Attributes("selected").InnerText = "1" Then
                    LibraryConfig.ConfigNodes(n).Attributes("selected").InnerText = "0"
                Else
                    LibraryConfig.ConfigNodes(n).Attributes("selected").InnerText = "1"
                End If
            Else
                LibraryConfig.ConfigNodes(n).Attributes("selected").InnerText = "0"
            End If
        Next

        LibraryConfig.ConfigDocument.Save(LibraryConfig.ConfigPath)
        ' Reloads and reselects the same profile by name, because fillList clears the list.
        fillList(ListView1.SelectedItems(0).SubItems(0).Text)

    End Sub

    Private Sub ListView1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        ' A double-click opens the profile the same way the Open button does.
        btnOpen_Click(Me, Nothing)
    End Sub
End Class
