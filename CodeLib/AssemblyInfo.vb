Imports System.Reflection

''' <summary>
''' Title and version of the program, from the attributes of the program's assembly (the title
''' falls back to the assembly name when no AssemblyTitle is set).
''' </summary>
Public Class AssemblyInfo

    Private ReadOnly _assembly As [Assembly] = GetType(AssemblyInfo).Assembly

    Public ReadOnly Property Title() As String
        Get
            Dim attr As AssemblyTitleAttribute = CType(Attribute.GetCustomAttribute(_assembly, GetType(AssemblyTitleAttribute)), AssemblyTitleAttribute)
            If attr IsNot Nothing AndAlso attr.Title <> "" Then Return attr.Title
            Return _assembly.GetName().Name
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Return _assembly.GetName().Version.ToString()
        End Get
    End Property

End Class
