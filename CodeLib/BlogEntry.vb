Imports System.Xml

''' <summary>
''' One blog entry of a stored web page, a BLOG element of the blog file. WebPageID and
''' WebPageDB name the page (item ID and library); every other attribute and the content of the
''' element are kept as read and written back unchanged.
''' </summary>
Public Class BlogEntry

    Public WebPageID As Integer
    Public WebPageDB As String = ""
    Private _source As XmlElement

    Public Sub New(ByVal element As XmlElement)
        _source = element
        Integer.TryParse(element.GetAttribute("WebPageID"), WebPageID)
        WebPageDB = element.GetAttribute("WebPageDB")
    End Sub

    ''' <summary>
    ''' Builds the element named name in doc; the caller appends it.
    ''' </summary>
    Public Function ToNode(ByVal doc As XmlDocument, ByVal name As String) As XmlElement
        Dim element As XmlElement = doc.CreateElement(name)
        If _source IsNot Nothing Then
            For Each attr As XmlAttribute In _source.Attributes
                element.SetAttribute(attr.Name, attr.Value)
            Next
            For Each child As XmlNode In _source.ChildNodes
                element.AppendChild(doc.ImportNode(child, True))
            Next
        End If
        element.SetAttribute("WebPageID", WebPageID.ToString())
        element.SetAttribute("WebPageDB", WebPageDB)
        Return element
    End Function

End Class
