Imports System.Xml
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Public Class ListViewColumnSorter
    Implements IComparer

    ''' <summary>
    ''' Zero-based index of the sub-item compared in Compare; it is also read to pick a per-column
    ''' mode from the ColumnModes array.
    ''' </summary>
    Private ColumnToSort As Integer
    Private OrderOfSort As SortOrder
    Public Enum SortMode
        ByText
        ByNumber
        ByDate
    End Enum

    ''' <summary>
    ''' Setting this directly does no toggling. Assigning Column toggles it. When it is
    ''' SortOrder.None, Compare treats every pair as equal.
    ''' </summary>
    Public Property Order() As SortOrder
        Get
            Return OrderOfSort
        End Get
        Set(ByVal Value As SortOrder)
            OrderOfSort = Value
        End Set
    End Property
    Public Property Mode() As SortMode
        Get
            Return _C_Mode
        End Get
        Set(ByVal Value As SortMode)
            _C_Mode = Value
        End Set
    End Property
    ''' <summary>
    ''' Per-column modes, indexed by column number. When set and long enough to cover the sorted
    ''' column, they override Mode in Compare.
    ''' </summary>
    Public WriteOnly Property ColumnModes() As SortMode()
        Set(ByVal Value As SortMode())
            _C_CModes = Value
        End Set
    End Property

    Private _C_Mode As SortMode
    Private _C_CModes As SortMode()

    ''' <summary>
    ''' Sets the fields directly, so passing a column here never toggles the order the way the
    ''' Column setter does.
    ''' </summary>
    Public Sub New(ByVal col As Integer, ByVal ord As SortOrder, ByVal cmod As SortMode)
        ColumnToSort = col
        OrderOfSort = ord
        _C_Mode = cmod

    End Sub
    Public Sub New()

        ColumnToSort = 0
        OrderOfSort = SortOrder.Ascending
        _C_Mode = SortMode.ByText

    End Sub

    Public Property Column() As Integer
        Get
            Return ColumnToSort
        End Get
        Set(ByVal Value As Integer)
            ' Picking the already-sorted column flips the direction, and None becomes Ascending.
            ' Picking a different column keeps the current direction. For example, column 2
            ' Ascending, set 2 gives Descending, then set 3 stays Descending.
            If ColumnToSort = Value Then
                Select Case OrderOfSort

                    Case SortOrder.Ascending
                        OrderOfSort = SortOrder.Descending
                    Case SortOrder.Descending
                        OrderOfSort = SortOrder.Ascending
                    Case Else
                        OrderOfSort = SortOrder.Ascending
                End Select
            End If
            ColumnToSort = Value
        End Set
    End Property

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim result As Integer
        If OrderOfSort = SortOrder.None Then
            Return 0
        End If

        result = 0
        Dim a As ListViewItem = CType(x, ListViewItem)
        Dim b As ListViewItem = CType(y, ListViewItem)
        ' Items with different sub-item counts are ranked -1 without looking at the column, before
        ' any negation for Descending.
        If a.SubItems.Count <> b.SubItems.Count Then
            result = -1
        End If
        If result = 0 Then
            If _C_CModes IsNot Nothing Then
                If _C_CModes.Length > ColumnToSort Then
                    ' The chosen column's mode is written back into _C_Mode, so the Mode property
                    ' afterwards reports the mode of the last column compared.
                    _C_Mode = _C_CModes(ColumnToSort)
                End If
            End If
            Select Case _C_Mode

                Case SortMode.ByNumber
                    Dim p1, p2 As Single
                    ' CInt converts the text to a whole number, and empty text counts as 0. The
                    ' result is held in a Single and compared numerically, so "9" sorts before
                    ' "10", unlike ByText.
                    p1 = CInt(IIf(a.SubItems(ColumnToSort).Text = "", 0, a.SubItems(ColumnToSort).Text))
                    p2 = CInt(IIf(b.SubItems(ColumnToSort).Text = "", 0, b.SubItems(ColumnToSort).Text))
                    result = p1.CompareTo(p2)
                Case SortMode.ByDate
                    Dim d1, d2 As Date
                    Try
                        d1 = Date.Parse(a.SubItems(ColumnToSort).Text)
                    Catch ex As Exception
                        ' Text that does not parse becomes the default Date, which is the earliest
                        ' possible value, so such rows sort first when ascending.
                        d1 = Nothing
                    End Try
                    Try
                        d2 = Date.Parse(b.SubItems(ColumnToSort).Text)
                    Catch ex As Exception
                        d2 = Nothing
                    End Try
                    result = DateTime.Compare(d1, d2)
                Case SortMode.ByText
                    result = String.Compare(a.SubItems(ColumnToSort).Text, b.SubItems(ColumnToSort).Text)
            End Select
        End If
        If OrderOfSort = SortOrder.Descending Then

            ' Descending is produced by negating the ascending result rather than by swapping the
            ' arguments.
            result = -result

        End If
        Return result

    End Function
End Class
Public Class NativeMethods

    ''Constants

    Private Const HDI_FORMAT As Integer = &H4
    Private Const HDF_LEFT As Integer = &H0
    Private Const HDF_RIGHT As Integer = &H1
    Private Const HDF_CENTER As Integer = &H2
    Private Const HDF_STRING As Integer = &H4000
    Private Const HDF_SORTUP As Integer = &H400
    Private Const HDF_SORTDOWN As Integer = &H200
    ''' <summary>
    ''' The list-view and header message numbers are offsets from their Win32 bases, for example
    ''' LVM_GETHEADER = &amp;H1000 + 31 = &amp;H101F and HDM_SETITEM = &amp;H1200 + 12 = &amp;H120C.
    ''' </summary>
    Private Const LVM_FIRST As Integer = &H1000
    Private Const LVM_GETHEADER As Integer = LVM_FIRST + 31
    Private Const HDM_FIRST As Integer = &H1200
    Private Const HDM_SETITEM As Integer = HDM_FIRST + 12

    'API Call Declares
    <System.Runtime.InteropServices.DllImport("user32", EntryPoint:="SendMessage")>
    Public Shared Function SendMessage(Handle As IntPtr, msg As Integer,
    wParam As IntPtr, lParam As IntPtr) As IntPtr
    End Function
    ''' <summary>
    ''' This overload takes the header item ByRef, so the structure is marshalled as a pointer in
    ''' lParam and any fields the call writes come back to the caller.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32", EntryPoint:="SendMessage")>
    Public Shared Function SendMessage(Handle As IntPtr, msg As Integer,
    wParam As IntPtr, ByRef lParam As HeaderItem) As IntPtr
    End Function

    ''' <summary>
    ''' Field order and types follow the Win32 HDITEM layout, because the structure is passed to
    ''' native code as is. Reordering or removing fields would shift every later member.
    ''' </summary>
    Public Structure HeaderItem
        Public _mask As Integer
        Public _index As Integer
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> Public _text As String
        Public _bitmap As IntPtr
        Public _textMax As Integer
        Public _format As Integer
        Public _lParam As IntPtr
        Public _image As Integer
        Public _order As Integer
        Public _type As Integer
        Public _filter As IntPtr
        Public _state As Integer
    End Structure

End Class
Public Class CssFontConverter
    ''' <summary>
    ''' Maps the enum to a CSS font-size keyword. FontSizeEnum.none and any value not listed give an
    ''' empty string.
    ''' </summary>
    Public Shared Function GetFontSizeName(a As FontSizeEnum) As String
        Dim s As String = String.Empty
        Select Case a
            Case FontSizeEnum.xx_small
                s = "xx-small"
            Case FontSizeEnum.large
                s = "large"
            Case FontSizeEnum.x_large
                s = "x-large"
            Case FontSizeEnum.xx_large
                s = "xx-large"
            Case FontSizeEnum.x_small
                s = "x-small"
            Case FontSizeEnum.small
                s = "small"
            Case FontSizeEnum.medium
                s = "medium"
            Case FontSizeEnum.none
                s = String.Empty
        End Select
        Return s
    End Function

    Public Shared Function GetFontWeightName(a As Boolean) As String
        Return IIf(a = True, "Bold", "Normal")
    End Function
    Public Shared Function GetFontStyleName(a As Boolean) As String
        Return IIf(a = True, "Italic", "Normal")
    End Function

    ''' <summary>
    ''' Buckets points into sizes 1 to 7 using upper bounds that are exclusive. For example, 13
    ''' gives 3, exactly 18 gives 5, and 40 gives 7.
    ''' </summary>
    Public Shared Function PointsToFontSize(a As Single) As FontSizeEnum
        Dim size As Integer = 0
        If a < 10 Then
            size = 1
        ElseIf a < 12 Then
            size = 2
        ElseIf a < 14 Then
            size = 3
        ElseIf a < 18.0F Then
            size = 4
        ElseIf a < 24.0F Then
            size = 5
        ElseIf a < 36 Then
            size = 6
        Else
            size = 7
        End If
        Return CType(size, FontSizeEnum)
    End Function
    ''' <summary>
    ''' Conversion goes through the integer overload, so the enum's underlying value picks the
    ''' points.
    ''' </summary>
    Public Shared Function FontSizeToPoints(a As FontSizeEnum) As Single
        Return FontSizeToPoints(CType(a, Integer))
    End Function
    ''' <summary>
    ''' Returns the lower bound of each PointsToFontSize band, except size 1, which gives 8.
    ''' Anything outside 1 to 7 gives 12. A round trip can shift the value, for example 13 points
    ''' gives size 3, which gives 12 points.
    ''' </summary>
    Public Shared Function FontSizeToPoints(a As Integer) As Single
        Dim f As Single = 0.0F
        Select Case a
            Case 3
                f = 12.0F
            Case 4
                f = 14.0F
            Case 5
                f = 18.0F
            Case 6
                f = 24.0F
            Case 1
                f = 8.0F
            Case 2
                f = 10.0F
            Case 7
                f = 36.0F
            Case Else
                f = 12.0F
        End Select
        Return f
    End Function
    Public Shared Function ParseFontSize(a As String) As FontSizeEnum
        Dim f As Single
        Try
            ' Strips every character except digits, dots and the literal '|' inside the class. For
            ' example, "14px" becomes "14", which gives size 4. If the remaining text fails to
            ' parse (empty, "1.2.3", or containing '|'), it counts as 0 points and becomes size 1.
            f = Single.Parse(Regex.Replace(a, "[^\d|\.]", ""))
        Catch ex As Exception
            f = 0.0F
        End Try
        Return PointsToFontSize(f)
    End Function

    Public Shared Function IsBoldWeight(a As String) As Boolean
        ' Unanchored and case-insensitive, so "BOLD", "700" and even "1700" match, while "600" and
        ' "normal" do not.
        Return Regex.IsMatch(a, "bold|bolder|700|800|900", RegexOptions.IgnoreCase)
    End Function
    Public Shared Function IsItalicStyle(a As String) As Boolean
        Return Regex.IsMatch(a, "italic|oblique", RegexOptions.IgnoreCase)
    End Function
End Class
Public Class PropertyValueEventArgs
    Inherits EventArgs
    Private property_V1 As Property_V
    Private pValue As Object

    ''' <summary>
    ''' Property is fixed at construction, but Value has a setter, so whoever receives these
    ''' arguments can replace it.
    ''' </summary>
    Public Sub New([property] As Property_V, val As Object)
        property_V1 = [property]
        pValue = val
    End Sub

    Public ReadOnly Property [Property]() As Property_V
        Get
            Return property_V1
        End Get
    End Property
    Public Property Value() As Object
        Get
            Return pValue
        End Get
        Set(value As Object)
            pValue = value
        End Set
    End Property
End Class
Public Class BlogStore
    ''' <summary>
    ''' Shared list held for the whole process, filled by LoadBlogs and written out by SaveBlogs.
    ''' </summary>
    Private Shared _entries As New ArrayList

    Public Shared Property Entries() As ArrayList
        Get
            Return _entries
        End Get
        Set(ByVal Value As ArrayList)
            _entries = Value
        End Set
    End Property

    Public Shared Function LoadBlogs() As Boolean

        ' Any failure returns False. If the file fails to load, Entries keeps its previous list. If a
        ' failure happens during the loop, Entries holds only the blogs read so far.
        Try
            ' Each load re-reads the file into the shared LibraryConfig document and overwrites
            ' its node fields, which SaveBlogs also reuses.
            LibraryConfig.ConfigDocument.Load(LibraryConfig.BlogPath)
            LibraryConfig.ConfigNode = LibraryConfig.ConfigDocument.DocumentElement
            LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/BLOG")
            ' The list is replaced only after the document loads and is queried, and entries keep
            ' the file's order of BLOG elements.
            _entries = New ArrayList
            For Each a As XmlElement In LibraryConfig.ConfigNodes
                _entries.Add(New BlogEntry(a))
            Next
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    Public Shared Sub SaveBlogs()
        ' The file is reloaded from disk first, so any in-memory edits to ConfigDocument are
        ' discarded. There is no Try, so load or save errors reach the caller.
        LibraryConfig.ConfigDocument.Load(LibraryConfig.BlogPath)
        LibraryConfig.ConfigNode = LibraryConfig.ConfigDocument.DocumentElement
        LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/BLOG")
        For index As Integer = 0 To LibraryConfig.ConfigNodes.Count - 1
            ' Each BLOG element is removed from its own parent. Nodes in the file other than
            ' /CodeLib/BLOG stay untouched.
            Dim y As XmlNode = LibraryConfig.ConfigNodes.Item(index).ParentNode
            y.RemoveChild(LibraryConfig.ConfigNodes(index))
        Next


        ' Every entry in Entries must be a BlogEntry, or the cast in this loop throws.
        For Each a As BlogEntry In _entries
            ' New BLOG nodes are appended to the root element in Entries order, after whatever
            ' other children remain.
            LibraryConfig.ConfigDocument.DocumentElement.AppendChild(a.ToNode(LibraryConfig.ConfigDocument, "BLOG"))
        Next
        LibraryConfig.ConfigDocument.Save(LibraryConfig.BlogPath)
    End Sub

End Class
