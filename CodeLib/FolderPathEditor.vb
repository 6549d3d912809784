' Shows a folder-browser dialog through the browser nested in the inherited designer folder-name
' editor, and returns the path of the chosen directory.
Imports System
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

Public Class FolderPathEditor
    'Creates a directory browser and returns path to chosen folder
    Inherits Windows.Forms.Design.FolderNameEditor

    Private bDialog As New FolderBrowser

    Public Function BrowseDialog(ByVal strComment As String) As String

        With bDialog
            .Style = FolderBrowserStyles.RestrictToSubfolders
            .StartLocation = FolderBrowserFolder.Desktop
            .Description = strComment
            ' Any result other than OK, including Cancel, returns an empty string instead of a
            ' path.
            If .ShowDialog() <> DialogResult.OK Then Return String.Empty
            Return .DirectoryPath
        End With

    End Function
End Class
