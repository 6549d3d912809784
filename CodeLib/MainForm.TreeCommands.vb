' Handles the right-click popups of the code tree and the commands they start. TreeMouseDown picks
' the root, library or item menu from the clicked node's Tag: Nothing for the root, 0 for a
' library, other values for items. It enables entries from NodeRegistry.Count and
' LibraryConfig.IsEnabled before showing the menu. The commands expand or collapse nodes, reload
' the UI, open a new node for label editing, or store the current library's default syntax in both
' the XML config file and _currentItem.
Imports System.Xml
Imports Crownwood.Magic.Menus
Imports UtilityLibrary.WinControls

Partial Class MainForm
  Inherits System.Windows.Forms.Form
  Implements ICodeLibraryView

  Private Sub SetDefaultSyntax(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim f As New SyntaxSettingsForm()

    With f
      ._tcbCodeType = tcbCodeType
      ' IndexOf gives -1 when the current syntax is not among LibraryConfig.Names.
      .TextComboBox1.SelectedIndex = Array.IndexOf(LibraryConfig.Names, _currentItem.syntax)
      .Text = "Set Default Syntax for " & LibraryConfig.ConnectionPrefix
    End With

    If f.ShowDialog() = DialogResult.OK Then
      ' The file is reloaded first, so the save below starts from what is on disk rather than an
      ' older in-memory document.
      LibraryConfig.ConfigDocument.Load(LibraryConfig.ConfigPath)
      With LibraryConfig.ConfigDocument
        Dim oChildElem As XmlElement
        LibraryConfig.ConfigNode = .DocumentElement
        LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/DB[@name=" & LibraryConfig.XPathLiteral(LibraryConfig.ConnectionPrefix) & "]")
        ' A library without an entry gets one: <DB name="..."><Syntax/></DB>.
        If LibraryConfig.ConfigNodes.Count = 0 Then
          oChildElem = .CreateElement("DB")
          oChildElem.SetAttribute("name", LibraryConfig.ConnectionPrefix)
          LibraryConfig.ConfigNode.AppendChild(oChildElem).AppendChild(.CreateElement("Syntax"))
          ' The query is run again so that ConfigNodes holds the element just added.
          LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/DB[@name=" & LibraryConfig.XPathLiteral(LibraryConfig.ConnectionPrefix) & "]")
        End If
        If LibraryConfig.ConfigNodes.Count > 0 Then
          oChildElem = LibraryConfig.ConfigNodes(0).Item("Syntax")
          oChildElem.InnerText = f.TextComboBox1.Text
        End If
        ' _currentItem is updated as well, so the dialog opens on the new value next time.
        _currentItem.syntax = f.TextComboBox1.Text
        .Save(LibraryConfig.ConfigPath)
      End With
    End If
    ' A form shown with ShowDialog is not disposed when it closes, so it is released here.
    f.Dispose()
  End Sub


  ' Like the library popup's entry: only with a library current and for a user who may edit.
  Private Sub UpdateDefaultSyntaxEnabled(ByVal sender As Object, ByVal e As System.EventArgs)
    Dim mi As MenuCommand = CType(sender, MenuCommand)
    mi.Enabled = Not _currentItem Is Nothing AndAlso LibraryConfig.IsEnabled
  End Sub


  Private Sub TreeMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    If e.Button = MouseButtons.Right Then
      ' A click on empty space gives Nothing, and then no menu opens.
      SelectedNode = tvCodeItems.GetNodeAt(e.X, e.Y)
      If Not SelectedNode Is Nothing Then
        tvCodeItems.SelectedNode = SelectedNode
        If SelectedNode.Tag Is Nothing Then
          ' Entries 3, 6 and 7 are enabled only when NodeRegistry has entries. Entry 4 also needs
          ' edit permission.
          If NodeRegistry.Count > 0 Then
            _rootNodeMenu.MenuCommands(3).Enabled = True
            _rootNodeMenu.MenuCommands(4).Enabled = LibraryConfig.IsEnabled
            _rootNodeMenu.MenuCommands(6).Enabled = True
            _rootNodeMenu.MenuCommands(7).Enabled = True
          Else
            _rootNodeMenu.MenuCommands(3).Enabled = False
            _rootNodeMenu.MenuCommands(4).Enabled = False
            _rootNodeMenu.MenuCommands(6).Enabled = False
            _rootNodeMenu.MenuCommands(7).Enabled = False
          End If
          _rootNodeMenu.TrackPopup(tvCodeItems.PointToScreen(New System.Drawing.Point(e.X, e.Y)))
        ElseIf Not (SelectedNode Is Nothing) AndAlso CInt(SelectedNode.Tag) = 0 Then
          If SelectedNode.IsExpanded Then
            _libraryNodeMenu.MenuCommands(0).Text = LibraryConfig.Store.GetText("collapse")
            With _libraryNodeMenu.MenuCommands(0)
              .Image = GetBitmap("Collapse")
            End With
          Else
            _libraryNodeMenu.MenuCommands(0).Text = LibraryConfig.Store.GetText("expand")
            With _libraryNodeMenu.MenuCommands(0)
              .Image = GetBitmap("Expand")
            End With
          End If
          _libraryNodeMenu.MenuCommands(8).Enabled = LibraryConfig.IsEnabled
          _libraryNodeMenu.TrackPopup(tvCodeItems.PointToScreen(New System.Drawing.Point(e.X, e.Y)))
        Else
          ' Item tags run from 1 to 99999998. A node added by AddNewNode has the tag 99999998,
          ' which passes the test, so entries 2 and 7 can be enabled for it.
          If Not (SelectedNode Is Nothing) AndAlso CInt(SelectedNode.Tag) > 0 AndAlso CInt(SelectedNode.Tag) < 99999999 Then
            CodeItemsMenu.MenuCommands(2).Enabled = LibraryConfig.IsEnabled
            CodeItemsMenu.MenuCommands(7).Enabled = True
          Else
            CodeItemsMenu.MenuCommands(2).Enabled = False
            CodeItemsMenu.MenuCommands(7).Enabled = False
          End If
          CodeItemsMenu.TrackPopup(tvCodeItems.PointToScreen(New System.Drawing.Point(e.X, e.Y)))
        End If
      End If
    End If
  End Sub


  Private Sub ToggleRootNode(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Dim b As Boolean
    ' Key "0" in collNodeKeys holds the library node.
    _currentNode = _currentItem.collNodeKeys("0")
    tvCodeItems.SelectedNode = _currentNode
    b = _currentNode.IsExpanded
    If b = True Then
      _currentNode.Collapse()
    Else
      _currentNode.Expand()
    End If
  End Sub


  Private Sub CollapseAllNodes(ByVal sender As Object, ByVal e As System.EventArgs)
    tvCodeItems.SelectedNode = tvCodeItems.Nodes(0)
    ' GetNodeCount(False) counts only direct children. Deeper nodes keep their expanded state and
    ' show it again when their parent is expanded.
    For i As Integer = 0 To tvCodeItems.Nodes(0).GetNodeCount(False) - 1
      tvCodeItems.Nodes(0).Nodes(i).Collapse()
    Next
  End Sub


  Private Sub ExpandAllNodes(ByVal sender As Object, ByVal e As System.EventArgs)
    tvCodeItems.ExpandAll()
  End Sub


  Private Sub ReloadItems(ByVal sender As Object, ByVal e As System.EventArgs)
    ResetUI()
  End Sub


  Private Sub AddNewNode(ByVal sender As System.Object, ByVal e As System.EventArgs)
    ' A node must be selected. The new, empty node is added under it.
    Dim oNode As TreeNode = tvCodeItems.SelectedNode.Nodes.Add("")
    SelectedNode = oNode
    oNode = SelectedNode
    ' Marker tag for a node that has not been saved yet.
    oNode.Tag = 99999998
    oNode.ImageIndex = 5
    oNode.SelectedImageIndex = 6
    ' A parent with a positive tag is an item, so it gets icon 2. The root's Nothing tag converts
    ' to 0, and a library's tag is 0, so neither changes.
    If CInt(oNode.Parent.Tag) > 0 Then
      oNode.Parent.ImageIndex = 2
      oNode.Parent.SelectedImageIndex = 2
    End If
    oNode = Nothing
    ' BeginEdit only works while LabelEdit is True.
    tvCodeItems.LabelEdit = True
    SelectedNode.EnsureVisible()
    SelectedNode.BeginEdit()
  End Sub

End Class
