Imports System

''' <summary>
''' Contract for reopening an entry from a recently used files list, given its path.
''' </summary>
Public Interface IMruFileOpener
    Sub OpenMRUFile(ByVal filePath As String)
End Interface

''' <summary>
''' The main window's contract; it is the recent-files contract under another name, so the
''' recent-files list calls MainForm back through it.
''' </summary>
Public Interface ICodeLibraryView
    Inherits IMruFileOpener
End Interface
