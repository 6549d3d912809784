Imports System.Xml

''' <summary>
''' One external tool of the configuration file, a TOOL element under the root:
''' &lt;TOOL Title="..." FileName="..." Arguments="..." WorkingDirectory="..."/&gt;. These are the
''' three fields a tool menu command runs ("file|arguments|directory") plus its caption.
''' </summary>
Public Class ToolEntry

    Public Title As String = ""
    Public FileName As String = ""
    Public Arguments As String = ""
    Public WorkingDirectory As String = ""

    ''' <summary>
    ''' Reads a TOOL element; a missing attribute reads as "".
    ''' </summary>
    Public Sub New(ByVal element As XmlElement)
        Title = element.GetAttribute("Title")
        FileName = element.GetAttribute("FileName")
        Arguments = element.GetAttribute("Arguments")
        WorkingDirectory = element.GetAttribute("WorkingDirectory")
    End Sub

    ''' <summary>
    ''' Builds the TOOL element in doc; the caller appends it.
    ''' </summary>
    Public Function Save(ByVal doc As XmlDocument) As XmlElement
        Dim element As XmlElement = doc.CreateElement("TOOL")
        element.SetAttribute("Title", Title)
        element.SetAttribute("FileName", FileName)
        element.SetAttribute("Arguments", Arguments)
        element.SetAttribute("WorkingDirectory", WorkingDirectory)
        Return element
    End Function

End Class
