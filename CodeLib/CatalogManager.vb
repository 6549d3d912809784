Imports Crownwood.Magic.Menus

''' <summary>
''' The list of libraries (MainForm.DataLoader): every library registered in CodeTable, most recently
''' opened first. It fills the recent-libraries popup and calls the main view back through the
''' recent-files contract when an entry is chosen.
''' </summary>
Public Class CatalogManager
    Private ReadOnly _owner As MainForm
    Private ReadOnly _view As ICodeLibraryView
    Private ReadOnly _titles As New ArrayList

    Public Sub New(ByVal owner As MainForm)
        _owner = owner
        _view = owner
    End Sub

    Public Sub AddTable(ByVal title As String)
        If Not _titles.Contains(title) Then _titles.Add(title)
    End Sub

    ''' <summary>
    ''' Opens a validated library and moves it to the top of the list.
    ''' </summary>
    Public Sub OpenDatabase(ByVal title As String)
        RemoveRecentFile(title)
        _titles.Insert(0, title)
        _owner.OpenDatabase(title, True)
    End Sub

    Public Sub RemoveRecentFile(ByVal title As String)
        _titles.Remove(title)
    End Sub

    ''' <summary>
    ''' Drops a library whose tables were deleted.
    ''' </summary>
    Public Sub RemoveSectionItem(ByVal title As String)
        RemoveRecentFile(title)
    End Sub

    ''' <summary>
    ''' Shows the libraries that are not open in the given popup; a choice goes back to the view's
    ''' OpenMRUFile.
    ''' </summary>
    Public Sub ShowPopupMenu(ByVal menu As PopupMenu, ByVal screenPoint As Point)
        While menu.MenuCommands.Count > 0
            menu.MenuCommands.RemoveAt(0)
        End While
        For Each title As String In _titles
            If Not MainForm.NodeRegistry.Contains(title) Then
                Dim command As New MenuCommand(title)
                AddHandler command.Click, AddressOf OnRecentClick
                menu.MenuCommands.Add(command)
            End If
        Next
        If menu.MenuCommands.Count = 0 Then
            Dim empty As New MenuCommand("(none)")
            empty.Enabled = False
            menu.MenuCommands.Add(empty)
        End If
        menu.TrackPopup(screenPoint)
    End Sub

    Private Sub OnRecentClick(ByVal sender As Object, ByVal e As EventArgs)
        _view.OpenMRUFile(CType(sender, MenuCommand).Text)
    End Sub
End Class
