Imports System

''' <summary>
''' Contract for reopening an entry from a recently used files list, given its path.
''' </summary>
Public Interface IMruFileOpener
    Sub OpenMRUFile(ByVal filePath As String)
End Interface
