' Keeps a shared list of blog entries for one web page, read from and written back to an XML file
' whose root is CodeLib, with each page's entries marked by WebPageID and WebPageDB attributes.
' LoadBlogs fills Entries from the matching BLOG elements, callers change the list, and SaveBlogs
' replaces that page's elements with the list's contents. Both methods work through the shared
' LibraryConfig document. Two Int16 converters supply fixed drop-down value lists.
Imports System.Xml
Imports System.Web
Imports System.ComponentModel

Public Class BlogStore2

#Region "CodeLib.BLOG"
    Private Shared _entries As New ArrayList()
    Public Shared Property Entries() As ArrayList
        Get
            Return _entries
        End Get
        Set(ByVal Value As ArrayList)
            _entries = Value
        End Set
    End Property

    Public Overloads Shared Function LoadBlogs(ByVal XMLFile As String, ByVal WebPageID As Integer, ByVal WebPageDB As String) As Boolean
        Try
            LibraryConfig.ConfigDocument.Load(XMLFile)
            LibraryConfig.ConfigNode = LibraryConfig.ConfigDocument.DocumentElement
            ' Only BLOG children of the root whose two attributes both match are picked, so
            ' entries for other pages in the same file are ignored.
            LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/BLOG[@WebPageID='" & WebPageID & "' and @WebPageDB='" & WebPageDB & "']")
            ' The list is replaced, not added to, so a second load drops any unsaved edits.
            Entries = New ArrayList
            Dim Z As XmlElement
            Dim C As BlogEntry
            For Each Z In LibraryConfig.ConfigNodes
                C = New BlogEntry(Z)
                ' Each entry is stamped with the page keys it was loaded for.
                C.WebPageID = WebPageID
                C.WebPageDB = WebPageDB
                Entries.Add(C)
            Next
        Catch ex As Exception
            ' Any load failure, such as a missing file, writes a new file holding only an
            ' empty CodeLib root, and the page starts with no entries.
            Entries = New ArrayList
            Try
                Dim X As New XmlTextWriter(XMLFile, System.Text.Encoding.UTF8)
                X.WriteStartDocument()
                X.WriteStartElement("CodeLib")
                X.WriteEndElement()
                X.WriteEndDocument()
                X.Flush()
                X.Close()
                X = Nothing
            Catch ex2 As Exception
                ' False means even the empty file could not be written, and Entries stays empty.
                Return False
            End Try
        End Try

        Return True
    End Function

    Public Overloads Shared Sub SaveBlogs(ByVal XMLFile As String, ByVal WebPageID As Integer, ByVal WebPageDB As String)
        ' Unlike LoadBlogs, a missing or unreadable file here raises the exception to the caller.
        LibraryConfig.ConfigDocument.Load(XMLFile)
        LibraryConfig.ConfigNode = LibraryConfig.ConfigDocument.DocumentElement
        LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/BLOG[@WebPageID='" & WebPageID & "' and @WebPageDB='" & WebPageDB & "']")
        ' The page's old elements are removed before the list is appended, so a save replaces that
        ' page's set instead of duplicating it, and other pages' elements are kept.
        For A As Integer = 0 To LibraryConfig.ConfigNodes.Count - 1
            LibraryConfig.ConfigNodes.Item(A).ParentNode.RemoveChild(LibraryConfig.ConfigNodes(A))
        Next
        Dim D As BlogEntry
        For Each D In Entries
            ' Keys are reset so ToNode writes every entry under the page being saved.
            D.WebPageID = WebPageID
            D.WebPageDB = WebPageDB
            ' New elements go at the end of the root, after any other pages' entries.
            LibraryConfig.ConfigDocument.DocumentElement.AppendChild(D.ToNode(LibraryConfig.ConfigDocument, "BLOG"))
        Next
        LibraryConfig.ConfigDocument.Save(XMLFile)
    End Sub
#End Region

End Class

#Region "CodeLib.SliderDelay"

Public Class SlideShowDelay
    Inherits Int16Converter

    Dim _Seconds As New ArrayList

    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

        Dim cnt As Integer = _Seconds.Count

        ' The list is built once per converter instance, on first use.
        If cnt = 0 Then
            ' Offers the whole numbers 1 to 10. Because GetStandardValuesExclusive returns True,
            ' the value must be picked from this list.
            For Sec As Integer = 1 To 10
                Dim T As Integer = _Seconds.Add(Sec)
            Next
        End If

        Return New TypeConverter.StandardValuesCollection(_Seconds)

    End Function

    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

End Class

#End Region

#Region "CodeLib.IntervalConverter"

Public Class IntervalConverter
    Inherits Int16Converter

    Dim _Max As New ArrayList

    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

        If _Max.Count = 0 Then
            ' Offers 10 to 30 inclusive, 21 values, built on first use like the delay list.
            For Val As Integer = 10 To 30
                Dim T As Integer = _Max.Add(Val)
            Next
        End If

        Return New TypeConverter.StandardValuesCollection(_Max)

    End Function

    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

End Class

#End Region
