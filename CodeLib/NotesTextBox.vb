Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' The notes editor of MainForm and FindReplaceForm: a RichTextBox that gives its content as HTML
''' (GetHtml, GetXhtml) and reads HTML back (Xhtml, drops and pastes of HTML), formats the
''' selection, and prints page by page (FormatRange). It works through the RichTextBox members
''' alone, so it runs the same under Mono.
''' </summary>
Public Class NotesTextBox
    Inherits System.Windows.Forms.RichTextBox

    ''' <summary>
    ''' Characters from Start on that share one font and colour.
    ''' </summary>
    Private Class Run
        Public Start As Integer
        Public Length As Integer
        Public Text As String
        Public Font As Font
        Public Color As Color
    End Class

    ''' <summary>
    ''' One line of the text (up to a line feed) with its alignment, bullet and runs.
    ''' </summary>
    Private Class Paragraph
        Public Start As Integer
        Public Alignment As HorizontalAlignment
        Public Bullet As Boolean
        Public Runs As New ArrayList
    End Class

    ''' <summary>
    ''' The formatting in force at a point of an HTML text, one per open element.
    ''' </summary>
    Private Class HtmlState
        Public Tag As String
        Public FontName As String
        Public Size As Single
        Public Style As FontStyle
        Public Color As Color
        Public Pre As Boolean
        Public Alignment As HorizontalAlignment
        Public Bullet As Boolean

        Public Function Clone() As HtmlState
            Return CType(MemberwiseClone(), HtmlState)
        End Function
    End Class

    ''' <summary>
    ''' What InsertHtml reads out of an HTML text: the text, its runs and lines (Paragraph), and
    ''' the open elements (HtmlState, the innermost last).
    ''' </summary>
    Private Class HtmlContent
        Public Box As NotesTextBox
        Public Text As New StringBuilder
        Public Runs As New ArrayList
        Public Paragraphs As New ArrayList
        Public Stack As New ArrayList
        Public LineCount As Integer
        Public LineStarted As Boolean

        Public Function State() As HtmlState
            Return CType(Stack(Stack.Count - 1), HtmlState)
        End Function

        ''' <summary>
        ''' A line is started by its first content (or a br); a break before it comes only then,
        ''' so trailing blocks and a br at the end of a block add no empty line.
        ''' </summary>
        Public Sub StartLine()
            If LineStarted Then Return
            If LineCount > 0 Then Text.Append(vbLf)
            LineCount += 1
            LineStarted = True
            Dim para As New Paragraph
            para.Start = Text.Length
            para.Alignment = State().Alignment
            para.Bullet = State().Bullet
            Paragraphs.Add(para)
        End Sub

        Public Sub AddText(ByVal s As String)
            If s.Length = 0 Then Return
            StartLine()
            Dim r As New Run
            r.Start = Text.Length
            r.Length = s.Length
            r.Font = Box.MakeFont(State())
            r.Color = State().Color
            Runs.Add(r)
            Text.Append(s)
        End Sub
    End Class

    Private Shared ReadOnly BlockTags As String() = {"p", "div", "li", "ul", "ol", "pre", "blockquote", "table", "tr", "h1", "h2", "h3", "h4", "h5", "h6"}
    Private Shared ReadOnly VoidTags As String() = {"br", "img", "hr", "meta", "link", "input", "col", "area", "base", "param", "wbr"}
    Private Shared ReadOnly HiddenTags As String() = {"head", "title", "style", "script"}

    ' Set while this class moves the selection itself, so no SelectionChanged reaches the form.
    Private _busy As Boolean
    ' The text as read for the print job under way; FormatRangeDone drops it.
    Private _printDocument As ArrayList

    Protected Overrides Sub OnSelectionChanged(ByVal e As EventArgs)
        If Not _busy Then MyBase.OnSelectionChanged(e)
    End Sub

#Region " Position "

    ''' <summary>
    ''' Zero-based line of the caret.
    ''' </summary>
    Public ReadOnly Property LineNumber() As Integer
        Get
            Return GetLineFromCharIndex(SelectionStart)
        End Get
    End Property

    ''' <summary>
    ''' Zero-based column of the caret in its line.
    ''' </summary>
    Public ReadOnly Property LinePosition() As Integer
        Get
            Return SelectionStart - GetFirstCharIndexFromLine(LineNumber)
        End Get
    End Property

#End Region

#Region " Formatting "

    ''' <summary>
    ''' Nothing where the selection's font can't be told: mixed fonts, or where Mono's
    ''' RichTextBox throws reading it (seen after an undo), so the toolbar update does not end the
    ''' program.
    ''' </summary>
    Public Shadows Property SelectionFont() As Font
        Get
            Try
                Return MyBase.SelectionFont
            Catch ex As NullReferenceException
                Return Nothing
            End Try
        End Get
        Set(ByVal value As Font)
            MyBase.SelectionFont = value
            FormatChanged()
        End Set
    End Property

    Public Shadows Property SelectionColor() As Color
        Get
            Return MyBase.SelectionColor
        End Get
        Set(ByVal value As Color)
            MyBase.SelectionColor = value
            FormatChanged()
        End Set
    End Property

    ''' <summary>
    ''' A new font or colour of selected text counts as a change, as on Windows (Mono's
    ''' RichTextBox leaves Modified as it was), so the notes are saved.
    ''' </summary>
    Private Sub FormatChanged()
        If SelectionLength > 0 Then Modified = True
    End Sub

    ''' <summary>
    ''' Gives the selection (or, with none, the text typed next) the font family name; sizes and
    ''' styles stay.
    ''' </summary>
    Public Sub SetSelectionFont(ByVal name As String)
        ChangeSelectionFont("name", name)
    End Sub

    Public Sub SetSelectionFontSize(ByVal size As Integer)
        ChangeSelectionFont("size", size)
    End Sub

    Public Sub Bold()
        ToggleStyle(FontStyle.Bold)
    End Sub

    Public Sub Italic()
        ToggleStyle(FontStyle.Italic)
    End Sub

    Public Sub Underline()
        ToggleStyle(FontStyle.Underline)
    End Sub

    ''' <summary>
    ''' Back to the control's font and colour, left aligned, no bullets: the selection, or the
    ''' whole text when nothing is selected.
    ''' </summary>
    Public Sub ResetFormatting()
        Dim start As Integer = SelectionStart, length As Integer = SelectionLength
        _busy = True
        Try
            If length = 0 Then SelectAll()
            SelectionFont = Font
            SelectionColor = ForeColor
            SelectionAlignment = HorizontalAlignment.Left
            SelectionBullet = False
        Finally
            [Select](start, length)
            _busy = False
        End Try
    End Sub

    ''' <summary>
    ''' Adds the style to the selection, or takes it away when the selection has it throughout.
    ''' </summary>
    Private Sub ToggleStyle(ByVal style As FontStyle)
        Dim current As Font = SelectionFont
        If current Is Nothing OrElse (current.Style And style) = 0 Then
            ChangeSelectionFont("add", style)
        Else
            ChangeSelectionFont("remove", style)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the font of the selection by ChangedFont(font, change, value); a selection of
    ''' mixed fonts is changed run by run, so each run keeps what the change leaves alone.
    ''' </summary>
    Private Sub ChangeSelectionFont(ByVal change As String, ByVal value As Object)
        If SelectionLength = 0 OrElse SelectionFont IsNot Nothing Then
            Dim current As Font = SelectionFont
            If current Is Nothing Then current = Font
            SelectionFont = ChangedFont(current, change, value)
            Return
        End If
        Dim start As Integer = SelectionStart, length As Integer = SelectionLength
        Dim document As ArrayList = ReadDocument(start, start + length)
        _busy = True
        Try
            For Each para As Paragraph In document
                For Each r As Run In para.Runs
                    [Select](r.Start, r.Length)
                    SelectionFont = ChangedFont(r.Font, change, value)
                Next
            Next
        Finally
            [Select](start, length)
            _busy = False
        End Try
    End Sub

    ''' <summary>
    ''' f with the family name ("name"), the size ("size"), or the style added ("add") or taken
    ''' away ("remove") that value gives.
    ''' </summary>
    Private Shared Function ChangedFont(ByVal f As Font, ByVal change As String, ByVal value As Object) As Font
        Select Case change
            Case "name"
                Return New Font(CStr(value), f.Size, f.Style)
            Case "size"
                Return New Font(f.FontFamily, CInt(value), f.Style)
            Case "add"
                Return New Font(f, f.Style Or CType(value, FontStyle))
        End Select
        Return New Font(f, f.Style And Not CType(value, FontStyle))
    End Function

#End Region

#Region " Find "

    ''' <summary>
    ''' Selects the match, as RichTextBox.Find does on Windows (Mono's finds without selecting), so
    ''' FindReplaceForm can replace it through SelectedText.
    ''' </summary>
    Public Shadows Function Find(ByVal str As String, ByVal start As Integer, ByVal options As RichTextBoxFinds) As Integer
        Dim index As Integer = MyBase.Find(str, start, options)
        If index >= 0 Then [Select](index, str.Length)
        Return index
    End Function

#End Region

#Region " Clipboard and drops "

    Public Sub CutSelection()
        If SelectionLength > 0 Then Cut()
    End Sub

    Public Sub CopySelection()
        If SelectionLength > 0 Then Copy()
    End Sub

    Public Sub PasteSelection()
        InsertData(Clipboard.GetDataObject(), True)
    End Sub

    ''' <summary>
    ''' Inserts the dropped data at the drop point: rich text, HTML (with its formatting), plain
    ''' text, or a picture (through the clipboard, as RichTextBox.Paste takes it).
    ''' </summary>
    Public Sub HandleDrop(ByVal e As DragEventArgs)
        [Select](GetCharIndexFromPosition(PointToClient(New Point(e.X, e.Y))), 0)
        InsertData(e.Data, False)
    End Sub

    Private Sub InsertData(ByVal data As IDataObject, ByVal fromClipboard As Boolean)
        If data Is Nothing Then Return
        If data.GetDataPresent(DataFormats.Rtf) Then
            SelectedRtf = CStr(data.GetData(DataFormats.Rtf))
        ElseIf data.GetDataPresent(DataFormats.Html) Then
            ' CF_HTML puts a header before the page and marks the part that was copied.
            Dim html As String = CStr(data.GetData(DataFormats.Html))
            Dim first As Integer = html.IndexOf("<!--StartFragment-->")
            Dim last As Integer = html.IndexOf("<!--EndFragment-->")
            If first >= 0 AndAlso last > first Then
                html = html.Substring(first, last - first)
            ElseIf html.IndexOf("<") > 0 Then
                html = html.Substring(html.IndexOf("<"))
            End If
            InsertHtml(html)
        ElseIf data.GetDataPresent(DataFormats.UnicodeText) Then
            SelectedText = CStr(data.GetData(DataFormats.UnicodeText))
        ElseIf data.GetDataPresent(DataFormats.Text) Then
            SelectedText = CStr(data.GetData(DataFormats.Text))
        Else
            If Not fromClipboard Then Clipboard.SetDataObject(data)
            Paste()
        End If
    End Sub

#End Region

#Region " HTML "

    ''' <summary>
    ''' The text as an HTML fragment: a p (li in a ul for bullets) per line with its alignment,
    ''' a span per run with its font, size, weight, style, decoration and colour. Spaces are kept
    ''' (pre-wrap) and everything outside ASCII is written as a character reference.
    ''' </summary>
    Public Function GetHtml() As String
        Dim html As New StringBuilder
        Dim inList As Boolean = False
        For Each para As Paragraph In ReadDocument(0, TextLength)
            If para.Bullet <> inList Then
                html.Append(IIf(para.Bullet, "<ul>", "</ul>"))
                inList = para.Bullet
            End If
            Dim tag As String = IIf(para.Bullet, "li", "p")
            html.AppendFormat("<{0} style=""margin:0;white-space:pre-wrap;text-align:{1}"">", tag, para.Alignment.ToString().ToLower())
            If para.Runs.Count = 0 Then html.Append("<br />")
            For Each r As Run In para.Runs
                Dim decoration As String = "none"
                If r.Font.Underline Then decoration = "underline"
                If r.Font.Strikeout Then decoration = IIf(r.Font.Underline, "underline line-through", "line-through")
                html.AppendFormat("<span style=""font-family:'{0}';font-size:{1}pt;font-weight:{2};font-style:{3};text-decoration:{4};color:#{5}"">", _
                    r.Font.Name, r.Font.SizeInPoints.ToString(CultureInfo.InvariantCulture), _
                    CssFontConverter.GetFontWeightName(r.Font.Bold), CssFontConverter.GetFontStyleName(r.Font.Italic), _
                    decoration, (r.Color.ToArgb() And &HFFFFFF).ToString("X6"))
                html.Append(HtmlEncode(r.Text)).Append("</span>")
            Next
            html.AppendFormat("</{0}>", tag).AppendLine()
        Next
        If inList Then html.AppendLine("</ul>")
        Return html.ToString()
    End Function

    ''' <summary>
    ''' The text as a whole XHTML document around GetHtml.
    ''' </summary>
    Public Function GetXhtml() As String
        Return "<?xml version=""1.0"" encoding=""us-ascii""?>" & vbCrLf & _
            "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & _
            "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf & "<head><title></title></head>" & vbCrLf & "<body>" & vbCrLf & _
            GetHtml() & "</body>" & vbCrLf & "</html>" & vbCrLf
    End Function

    ''' <summary>
    ''' The text as XHTML; setting it replaces the text by the formatted content of an HTML text
    ''' (GetXhtml's or any other page's).
    ''' </summary>
    Public Property Xhtml() As String
        Get
            Return GetXhtml()
        End Get
        Set(ByVal Value As String)
            Clear()
            InsertHtml(Value)
            [Select](0, 0)
        End Set
    End Property

    Private Shared Function HtmlEncode(ByVal text As String) As String
        Dim result As New StringBuilder
        Dim i As Integer = 0
        While i < text.Length
            Dim c As Char = text(i)
            Select Case c
                Case "&"c : result.Append("&amp;")
                Case "<"c : result.Append("&lt;")
                Case ">"c : result.Append("&gt;")
                Case """"c : result.Append("&quot;")
                Case Else
                    If AscW(c) >= 32 AndAlso AscW(c) < 127 OrElse c = vbTab Then
                        result.Append(c)
                    ElseIf Char.IsSurrogatePair(text, i) Then
                        result.Append("&#").Append(Char.ConvertToUtf32(text, i)).Append(";")
                        i += 1
                    Else
                        result.Append("&#").Append(AscW(c) And &HFFFF).Append(";")
                    End If
            End Select
            i += 1
        End While
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Inserts the formatted content of an HTML text in place of the selection. Block elements
    ''' (p, div, li ...) and br break lines as a browser shows them; b, i, u, s, font, h1-h6 and
    ''' the style attribute (font-*, text-decoration, color, text-align, white-space) format the
    ''' text; head, style and script are left out.
    ''' </summary>
    Private Sub InsertHtml(ByVal html As String)
        Dim content As New HtmlContent
        content.Box = Me
        Dim text As StringBuilder = content.Text
        Dim hidden As Integer = 0

        Dim stack As ArrayList = content.Stack
        Dim root As New HtmlState
        root.Tag = ""
        root.FontName = Font.Name
        root.Size = Font.SizeInPoints
        root.Style = Font.Style
        root.Color = ForeColor
        stack.Add(root)

        Dim tokens As MatchCollection = Regex.Matches(html, "<!--.*?-->|<(/?)([a-zA-Z][a-zA-Z0-9]*)((?:[^>""']|""[^""]*""|'[^']*')*)>|<[^>]*>|[^<]+", RegexOptions.Singleline)
        For Each token As Match In tokens
            Dim state As HtmlState = content.State()
            If Not token.Value.StartsWith("<") Then
                If hidden > 0 Then Continue For
                Dim s As String = token.Value
                If state.Pre Then
                    Dim lines As String() = WebUtility.HtmlDecode(s.Replace(vbCrLf, vbLf)).Replace(ChrW(160), " "c).Split(CChar(vbLf))
                    For i As Integer = 0 To lines.Length - 1
                        If i > 0 Then
                            content.StartLine()
                            content.LineStarted = False
                        End If
                        content.AddText(lines(i))
                    Next
                Else
                    s = Regex.Replace(s, "[ \t\r\n\f]+", " ")
                    If Not content.LineStarted OrElse (text.Length > 0 AndAlso text(text.Length - 1) = " "c) Then s = s.TrimStart(" "c)
                    content.AddText(WebUtility.HtmlDecode(s).Replace(ChrW(160), " "c))
                End If
                Continue For
            End If
            If Not token.Groups(2).Success Then Continue For ' comment, doctype, xml declaration

            Dim name As String = token.Groups(2).Value.ToLowerInvariant()
            Dim closing As Boolean = token.Groups(1).Value = "/"
            Dim attributes As String = token.Groups(3).Value
            Dim selfClosing As Boolean = attributes.TrimEnd().EndsWith("/") OrElse Array.IndexOf(VoidTags, name) >= 0

            If Array.IndexOf(HiddenTags, name) >= 0 Then
                If closing Then
                    hidden = Math.Max(0, hidden - 1)
                ElseIf Not selfClosing Then
                    hidden += 1
                End If
                Continue For
            End If
            If hidden > 0 Then Continue For

            If Array.IndexOf(BlockTags, name) >= 0 Then content.LineStarted = False
            If closing Then
                For i As Integer = stack.Count - 1 To 1 Step -1
                    If CType(stack(i), HtmlState).Tag = name Then
                        stack.RemoveRange(i, stack.Count - i)
                        Exit For
                    End If
                Next
            ElseIf name = "br" Then
                content.StartLine()
                content.LineStarted = False
            ElseIf Not selfClosing Then
                stack.Add(OpenElement(state, name, attributes))
            End If
        Next

        Dim offset As Integer = SelectionStart
        _busy = True
        Try
            SelectedText = text.ToString()
            For Each para As Paragraph In content.Paragraphs
                [Select](offset + para.Start, 0)
                SelectionAlignment = para.Alignment
                If para.Bullet Then SelectionBullet = True
            Next
            For Each r As Run In content.Runs
                [Select](offset + r.Start, r.Length)
                SelectionFont = r.Font
                SelectionColor = r.Color
            Next
            [Select](offset + text.Length, 0)
        Finally
            _busy = False
        End Try
    End Sub

    ''' <summary>
    ''' The state inside an element that opens in state.
    ''' </summary>
    Private Shared Function OpenElement(ByVal parent As HtmlState, ByVal name As String, ByVal attributes As String) As HtmlState
        Dim state As HtmlState = parent.Clone()
        state.Tag = name
        Dim values As New Hashtable
        For Each a As Match In Regex.Matches(attributes, "([\w-]+)\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s>]+))")
            values(a.Groups(1).Value.ToLowerInvariant()) = WebUtility.HtmlDecode(a.Groups(2).Value & a.Groups(3).Value & a.Groups(4).Value)
        Next

        Select Case name
            Case "b", "strong"
                state.Style = state.Style Or FontStyle.Bold
            Case "i", "em"
                state.Style = state.Style Or FontStyle.Italic
            Case "u", "ins"
                state.Style = state.Style Or FontStyle.Underline
            Case "s", "strike", "del"
                state.Style = state.Style Or FontStyle.Strikeout
            Case "pre"
                state.Pre = True
            Case "li"
                state.Bullet = True
            Case "h1", "h2", "h3", "h4", "h5", "h6"
                ' h1 is size 6 (24pt) down to h6, size 1 (8pt).
                state.Style = state.Style Or FontStyle.Bold
                state.Size = CssFontConverter.FontSizeToPoints(7 - CInt(name.Substring(1)))
            Case "font"
                If values.ContainsKey("face") Then state.FontName = FirstFamily(CStr(values("face")))
                If values.ContainsKey("color") Then state.Color = ParseColor(CStr(values("color")), state.Color)
                If values.ContainsKey("size") Then
                    ' "+1" and "-1" are relative to the default size 3.
                    Dim size As String = CStr(values("size")).Trim()
                    Dim n As Integer = CInt(Val(size))
                    If size.StartsWith("+") OrElse size.StartsWith("-") Then n += 3
                    state.Size = CssFontConverter.FontSizeToPoints(n)
                End If
        End Select

        If values.ContainsKey("align") Then state.Alignment = ParseAlignment(CStr(values("align")), state.Alignment)
        If values.ContainsKey("style") Then
            For Each declaration As String In CStr(values("style")).Split(";"c)
                Dim colon As Integer = declaration.IndexOf(":"c)
                If colon < 0 Then Continue For
                Dim value As String = declaration.Substring(colon + 1).Trim()
                Select Case declaration.Substring(0, colon).Trim().ToLowerInvariant()
                    Case "font-family"
                        state.FontName = FirstFamily(value)
                    Case "font-size"
                        state.Size = ParseSize(value, state.Size)
                    Case "font-weight"
                        state.Style = IIf(CssFontConverter.IsBoldWeight(value), state.Style Or FontStyle.Bold, state.Style And Not FontStyle.Bold)
                    Case "font-style"
                        state.Style = IIf(CssFontConverter.IsItalicStyle(value), state.Style Or FontStyle.Italic, state.Style And Not FontStyle.Italic)
                    Case "text-decoration"
                        Dim decoration As String = value.ToLowerInvariant()
                        state.Style = IIf(decoration.Contains("underline"), state.Style Or FontStyle.Underline, state.Style And Not FontStyle.Underline)
                        state.Style = IIf(decoration.Contains("line-through"), state.Style Or FontStyle.Strikeout, state.Style And Not FontStyle.Strikeout)
                    Case "color"
                        state.Color = ParseColor(value, state.Color)
                    Case "text-align"
                        state.Alignment = ParseAlignment(value, state.Alignment)
                    Case "white-space"
                        state.Pre = value.ToLowerInvariant().StartsWith("pre")
                End Select
            Next
        End If
        Return state
    End Function

    ''' <summary>
    ''' A CSS font size in points: "9pt" as it is, the keywords xx-small to xx-large as the HTML
    ''' sizes 1 to 7, anything else through CssFontConverter.ParseFontSize.
    ''' </summary>
    Private Shared Function ParseSize(ByVal value As String, ByVal current As Single) As Single
        Dim points As Match = Regex.Match(value, "^\s*([0-9]*\.?[0-9]+)\s*pt\s*$", RegexOptions.IgnoreCase)
        If points.Success Then Return Single.Parse(points.Groups(1).Value, CultureInfo.InvariantCulture)
        For Each size As FontSizeEnum In [Enum].GetValues(GetType(FontSizeEnum))
            If size <> FontSizeEnum.none AndAlso String.Equals(value.Trim(), CssFontConverter.GetFontSizeName(size), StringComparison.OrdinalIgnoreCase) Then
                Return CssFontConverter.FontSizeToPoints(size)
            End If
        Next
        If Not Regex.IsMatch(value, "[0-9]") Then Return current
        Return CssFontConverter.FontSizeToPoints(CssFontConverter.ParseFontSize(value))
    End Function

    Private Shared Function FirstFamily(ByVal value As String) As String
        Return value.Split(","c)(0).Trim().Trim("'"c, """"c)
    End Function

    Private Shared Function ParseColor(ByVal value As String, ByVal current As Color) As Color
        Try
            Return ColorTranslator.FromHtml(value.Trim())
        Catch ex As Exception
            Return current
        End Try
    End Function

    Private Shared Function ParseAlignment(ByVal value As String, ByVal current As HorizontalAlignment) As HorizontalAlignment
        Select Case value.Trim().ToLowerInvariant()
            Case "left"
                Return HorizontalAlignment.Left
            Case "center"
                Return HorizontalAlignment.Center
            Case "right"
                Return HorizontalAlignment.Right
        End Select
        Return current
    End Function

    ''' <summary>
    ''' The font of an HTML state; a family the machine lacks, or one without the style, gives the
    ''' control's family.
    ''' </summary>
    Private Function MakeFont(ByVal state As HtmlState) As Font
        Try
            Return New Font(state.FontName, state.Size, state.Style)
        Catch ex As ArgumentException
            Return New Font(Font.FontFamily, state.Size, state.Style)
        End Try
    End Function

#End Region

#Region " Reading the formatting "

    ''' <summary>
    ''' The lines touching the characters first to last - 1, each with its alignment, bullet and
    ''' runs (line feeds belong to no run). The selection is put back afterwards.
    ''' </summary>
    Private Function ReadDocument(ByVal first As Integer, ByVal last As Integer) As ArrayList
        Dim document As New ArrayList
        Dim content As String = Text
        Dim selStart As Integer = SelectionStart, selLength As Integer = SelectionLength
        Dim para As Paragraph = Nothing
        Dim current As Run = Nothing
        last = Math.Min(last, content.Length)
        _busy = True
        Try
            For i As Integer = first To last
                If para Is Nothing Then
                    [Select](i, 0)
                    para = New Paragraph
                    para.Start = i
                    para.Alignment = SelectionAlignment
                    para.Bullet = SelectionBullet
                    document.Add(para)
                    current = Nothing
                End If
                If i = last Then Exit For
                If content(i) = vbLf Then
                    para = Nothing
                    Continue For
                End If
                [Select](i, 1)
                Dim f As Font = SelectionFont
                If f Is Nothing Then f = Font
                Dim c As Color = SelectionColor
                If current Is Nothing OrElse Not current.Font.Equals(f) OrElse current.Color.ToArgb() <> c.ToArgb() Then
                    current = New Run
                    current.Start = i
                    current.Font = f
                    current.Color = c
                    para.Runs.Add(current)
                End If
                current.Length += 1
            Next
        Finally
            [Select](selStart, selLength)
            _busy = False
        End Try
        For Each p As Paragraph In document
            For Each r As Run In p.Runs
                r.Text = content.Substring(r.Start, r.Length)
            Next
        Next
        Return document
    End Function

#End Region

#Region " Printing "

    ''' <summary>
    ''' A piece of a printed line: a word with its spaces, a tab, or part of a word too long for a
    ''' line, at X from the left margin.
    ''' </summary>
    Private Class Piece
        Public Start As Integer
        Public Text As String
        Public Font As Font
        Public Color As Color
        Public X As Single
        Public Width As Single
    End Class

    ''' <summary>
    ''' Lays the characters charFrom to charTo - 1 out on the page inside its margins, word-wrapped
    ''' with their fonts, colours and alignment, and draws them unless measureOnly. Returns the
    ''' first character that did not fit (charTo when all did). The text is read once per print
    ''' job; FormatRangeDone ends the job.
    ''' </summary>
    Public Function FormatRange(ByVal measureOnly As Boolean, ByVal e As PrintPageEventArgs, ByVal charFrom As Integer, ByVal charTo As Integer) As Integer
        If _printDocument Is Nothing Then _printDocument = ReadDocument(0, TextLength)
        Dim g As Graphics = e.Graphics
        ' Mono's printer surface (the one whose clip is empty) measures and draws text in points
        ' whatever the page unit: there the page is laid out in points, 0.72 of its hundredths.
        Dim scale As Single = 1
        If g.VisibleClipBounds.IsEmpty Then g.PageUnit = GraphicsUnit.Point : scale = 0.72F
        Dim page As Rectangle = Rectangle.Round(New RectangleF(e.MarginBounds.X * scale, e.MarginBounds.Y * scale, e.MarginBounds.Width * scale, e.MarginBounds.Height * scale))
        Dim format As StringFormat = CType(StringFormat.GenericTypographic.Clone(), StringFormat)
        format.FormatFlags = format.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
        Dim tabWidth As Single = g.MeasureString("        ", Font, PointF.Empty, format).Width
        Dim y As Single = page.Top

        Try
            For Each para As Paragraph In _printDocument
                Dim paraEnd As Integer = para.Start
                If para.Runs.Count > 0 Then paraEnd = CType(para.Runs(para.Runs.Count - 1), Run).Start + CType(para.Runs(para.Runs.Count - 1), Run).Length
                If para.Start >= charTo Then Exit For
                If paraEnd < charFrom OrElse (para.Runs.Count = 0 AndAlso para.Start < charFrom) Then Continue For

                Dim line As New ArrayList
                Dim x As Single = 0
                For Each r As Run In para.Runs
                    For Each word As Match In Regex.Matches(r.Text, "\t|[^ \t]+ *| +")
                        Dim start As Integer = Math.Max(r.Start + word.Index, charFrom)
                        Dim wordEnd As Integer = Math.Min(r.Start + word.Index + word.Length, charTo)
                        Dim rest As String = ""
                        If wordEnd > start Then rest = r.Text.Substring(start - r.Start, wordEnd - start)
                        While rest.Length > 0
                            Dim p As New Piece
                            p.Start = start
                            p.Font = r.Font
                            p.Color = r.Color
                            p.Text = rest
                            If rest = vbTab Then
                                p.Width = tabWidth - (x Mod tabWidth)
                            Else
                                p.Width = g.MeasureString(rest, r.Font, PointF.Empty, format).Width
                            End If
                            ' A word that does not fit goes to the next line; one longer than a
                            ' whole line is cut where the line ends.
                            If x + g.MeasureString(rest.TrimEnd(" "c), r.Font, PointF.Empty, format).Width > page.Width Then
                                If line.Count > 0 Then
                                    If Not PrintLine(g, line, para.Alignment, page, y, measureOnly, format) Then Return CType(line(0), Piece).Start
                                    line.Clear()
                                    x = 0
                                    Continue While
                                End If
                                Dim fit As Integer = rest.Length - 1
                                While fit > 1 AndAlso g.MeasureString(rest.Substring(0, fit), r.Font, PointF.Empty, format).Width > page.Width
                                    fit -= 1
                                End While
                                p.Text = rest.Substring(0, Math.Max(fit, 1))
                                p.Width = g.MeasureString(p.Text, r.Font, PointF.Empty, format).Width
                            End If
                            p.X = x
                            line.Add(p)
                            x += p.Width
                            start += p.Text.Length
                            rest = rest.Substring(p.Text.Length)
                        End While
                    Next
                Next
                If line.Count > 0 OrElse para.Runs.Count = 0 Then
                    If Not PrintLine(g, line, para.Alignment, page, y, measureOnly, format) Then
                        If line.Count > 0 Then Return CType(line(0), Piece).Start
                        Return para.Start
                    End If
                End If
            Next
        Finally
            format.Dispose()
        End Try
        Return charTo
    End Function

    ''' <summary>
    ''' Draws one line at y (pieces on a common baseline) and moves y below it. False when the
    ''' line no longer fits on the page; the first line of a page is always taken.
    ''' </summary>
    Private Function PrintLine(ByVal g As Graphics, ByVal line As ArrayList, ByVal alignment As HorizontalAlignment, ByVal page As Rectangle, ByRef y As Single, ByVal measureOnly As Boolean, ByVal format As StringFormat) As Boolean
        Dim height As Single = 0, ascent As Single = 0, width As Single = 0
        If line.Count = 0 Then height = Font.GetHeight(g)
        For Each p As Piece In line
            height = Math.Max(height, p.Font.GetHeight(g))
            ascent = Math.Max(ascent, FontAscent(g, p.Font))
            width = p.X + p.Width
        Next
        If y + height > page.Bottom AndAlso y > page.Top Then Return False

        If Not measureOnly Then
            Dim shift As Single = 0
            If alignment = HorizontalAlignment.Center Then shift = (page.Width - width) / 2
            If alignment = HorizontalAlignment.Right Then shift = page.Width - width
            For Each p As Piece In line
                If p.Text = vbTab Then Continue For
                Dim brush As New SolidBrush(p.Color)
                g.DrawString(p.Text, p.Font, brush, page.Left + shift + p.X, y + ascent - FontAscent(g, p.Font), format)
                brush.Dispose()
            Next
        End If
        y += height
        Return True
    End Function

    Private Shared Function FontAscent(ByVal g As Graphics, ByVal f As Font) As Single
        Return f.GetHeight(g) * f.FontFamily.GetCellAscent(f.Style) / f.FontFamily.GetLineSpacing(f.Style)
    End Function

    ''' <summary>
    ''' Ends a print job: the text read for it is dropped, so the next job reads it afresh.
    ''' </summary>
    Public Sub FormatRangeDone()
        _printDocument = Nothing
    End Sub

#End Region

End Class
