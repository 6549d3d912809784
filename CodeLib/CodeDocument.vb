''' <summary>
''' One open library: its title (the suffix of its tables), the list of its items shown in a tab of
''' MainForm.tbRoot, its tree nodes keyed by item ID ("0" is the library node) and its default
''' syntax. MainForm keeps the open libraries in NodeRegistry, keyed by title.
''' </summary>
Public Class CodeDocument
    Public Title As String
    Public lvRoot As New UtilityLibrary.WinControls.ListViewEx()
    Public collNodeKeys As New Microsoft.VisualBasic.Collection()
    Public syntax As String = ""
    Public Page As New Crownwood.Magic.Controls.TabPage()

    Public Sub New(ByVal libraryTitle As String)
        Title = libraryTitle
        lvRoot.View = View.Details
        lvRoot.FullRowSelect = True
        lvRoot.HideSelection = False
    End Sub
End Class
