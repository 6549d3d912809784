' Shows a find and replace dialog centred over a given rectangle and works on either a
' NotesTextBox or a TextEditorControl. Each button handler first checks that the find box is not
' empty. It then disables the three action buttons, calls the LookForText or ReplaceAllText
' overload chosen by _documentType, and re-enables the buttons afterwards. LookForText searches
' from the caret or selection, wraps once to the start, selects the hit and, in replace mode,
' swaps it for txtReplace. ReplaceAllText changes every match at once, and AscertainState keeps
' the buttons disabled while the find box is empty.
Imports System.Windows.Forms
Imports System.Text.RegularExpressions

''' <summary>
''' Find and replace over one of two targets. Each constructor sets only its own field, so
''' _documentType must match the constructor used: "Notes" reads m_NotesTextBox, anything else reads
''' m_TextEditor.
''' </summary>
Public Class FindReplaceForm

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal r As NotesTextBox, ByVal rec As Rectangle)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_NotesTextBox = r
        ' Centres the form over rec. For rec at X 100 with Width 800 and a form 400 wide, X
        ' becomes 100 + (800 - 400) / 2 = 300, and Y is worked out the same way from the heights.
        Me.Location = New Point(CInt(rec.X + (rec.Width - Me.Width) / 2), CInt(rec.Y + ((rec.Height - Me.Height) / 2)))
        ' Sets the action buttons from the find box's initial text before any TextChanged event
        ' has fired.
        AscertainState(Nothing, Nothing)
    End Sub

    Public Sub New(ByVal r As ICSharpCode.TextEditor.TextEditorControl, ByVal rec As Rectangle)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_TextEditor = r
        Me.Location = New Point(CInt(rec.X + (rec.Width - Me.Width) / 2), CInt(rec.Y + ((rec.Height - Me.Height) / 2)))
        AscertainState(Nothing, Nothing)
    End Sub

#End Region

#Region " Declarations "

    Dim m_NotesTextBox As NotesTextBox
    Dim m_TextEditor As ICSharpCode.TextEditor.TextEditorControl
    ''' <summary>
    ''' Both public fields are read in Form1_Load, so they must be set before the form is shown.
    ''' </summary>
    Public _documentType As String
    Public _showReplaceRow As Boolean

#End Region

    ' Note: empty string for text field should be ignored! / 21-3-2005
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When _showReplaceRow is True, the title becomes Find and the form shrinks by Panel3's
        ' height as that panel is hidden. Otherwise the title is Find / Replace.
        If _showReplaceRow = True Then
            Me.Text = "Find"
            Me.Height = Me.Height - Me.Panel3.Height
            Me.Panel3.Visible = False
        Else
            Me.Text = "Find / Replace"
        End If
        ' Seeds the find box with the current selection. The Text assignment raises TextChanged,
        ' so AscertainState enables the buttons when the selection is not empty.
        If _documentType = "Notes" Then
            'start of code - get selected text
            Me.txtFind.Text = m_NotesTextBox.SelectedText
            Me.chkMatchCase.Visible = True
            Me.chkMatchWord.Visible = True
            Exit Sub
            'end of code - get selected text
        End If
        Me.txtFind.Text = m_TextEditor.ActiveTextAreaControl.SelectionManager.SelectedText
        Me.chkMatchCase.Visible = True
        Me.chkMatchWord.Visible = True
    End Sub

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        If Me.txtFind.Text = "" Then
            MessageBox.Show("You must type in the text you want to find.", "Find?", _
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        Else
            ' The buttons stay disabled while the search runs, including while a not found message
            ' box is open, and are re-enabled once it returns.
            Me.btnReplace.Enabled = False
            Me.btnReplaceAll.Enabled = False
            Me.btnFind.Enabled = False
        End If

        If _documentType = "Notes" Then
            LookForText(m_NotesTextBox, Me.txtFind.Text, Me.chkMatchCase.Checked, Me.chkMatchWord.Checked, "Find")
        Else
            LookForText(m_TextEditor, Me.txtFind.Text, Me.chkMatchCase.Checked, Me.chkMatchWord.Checked, "Find")
        End If
        Me.btnFind.Enabled = True
        Me.btnReplace.Enabled = True
        Me.btnReplaceAll.Enabled = True
    End Sub

    Private Sub btnReplace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReplace.Click
        If Me.txtFind.Text = "" Then
            MessageBox.Show("You must type in the text you want to find.", "Find?", _
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Me.btnReplace.Enabled = False
        Me.btnReplaceAll.Enabled = False
        Me.btnFind.Enabled = False

        ' Replace mode starts the search at the selection itself rather than one past it, so a
        ' match selected by an earlier Find is the one replaced.
        If _documentType = "Notes" Then
            LookForText(m_NotesTextBox, Me.txtFind.Text, Me.chkMatchCase.Checked, Me.chkMatchWord.Checked, "Replace")
        Else
            LookForText(m_TextEditor, Me.txtFind.Text, Me.chkMatchCase.Checked, Me.chkMatchWord.Checked, "Replace")
        End If

        Me.btnFind.Enabled = True
        Me.btnReplace.Enabled = True
        Me.btnReplaceAll.Enabled = True
    End Sub

    Private Sub btnReplaceAll_Click(sender As System.Object, e As System.EventArgs) Handles btnReplaceAll.Click
        If Me.txtFind.Text = "" Then
            MessageBox.Show("You must type in the text you want to find.", "Find?", _
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Me.btnReplace.Enabled = False
        Me.btnReplaceAll.Enabled = False
        Me.btnFind.Enabled = False

        If _documentType = "Notes" Then
            ReplaceAllText(m_NotesTextBox, Me.txtFind.Text, Me.txtReplace.Text, Me.chkMatchCase.Checked, Me.chkMatchWord.Checked)
        Else
            ReplaceAllText(m_TextEditor, Me.txtFind.Text, Me.txtReplace.Text, Me.chkMatchCase.Checked, Me.chkMatchWord.Checked)
        End If
        Me.btnFind.Enabled = True
        Me.btnReplace.Enabled = True
        Me.btnReplaceAll.Enabled = True
    End Sub

    ''' <summary>
    ''' Runs from both constructors and on every change to the find box, and enables the three
    ''' action buttons only when the box holds text.
    ''' </summary>
    Private Sub AscertainState(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFind.TextChanged
        If Me.txtFind.Text = "" Then
            Me.btnFind.Enabled = False
            Me.btnReplace.Enabled = False
            Me.btnReplaceAll.Enabled = False
        Else
            Me.btnFind.Enabled = True
            Me.btnReplace.Enabled = True
            Me.btnReplaceAll.Enabled = True
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Focus goes back to the owner before closing, so the form must have been shown with an
        ' Owner.
        Me.Owner.Focus()
        Me.Close()
    End Sub

    Private Sub LookForText(ByVal f0 As NotesTextBox, ByVal text As String, ByVal matchCase As Boolean, _
        ByVal matchWord As Boolean, ByVal txtHere As String)
        Dim myFinds As RichTextBoxFinds
        Dim I As Integer

        If text Is Nothing Then Exit Sub

        ' Maps the two check boxes onto RichTextBoxFinds flags. For example, both checked gives
        ' MatchCase Or WholeWord and neither checked gives None.
        Select Case True
            Case matchCase And matchWord
                myFinds = RichTextBoxFinds.MatchCase Or RichTextBoxFinds.WholeWord
            Case matchCase
                myFinds = RichTextBoxFinds.MatchCase
            Case matchWord
                myFinds = RichTextBoxFinds.WholeWord
            Case Else
                myFinds = RichTextBoxFinds.None
        End Select

        ' Replace searches from SelectionStart so the selected match is found again and replaced.
        ' Find starts one past it so that repeated clicks move on to the next match.
        If txtHere = "Replace" Then
            I = f0.Find(text, m_NotesTextBox.SelectionStart, myFinds)
        Else
            ' When the caret is at the end of the text, SelectionStart + 1 is past the end and
            ' Find throws. The catch treats that as no match, so the search below wraps to the
            ' start.
            Try
                I = f0.Find(text, m_NotesTextBox.SelectionStart + 1, myFinds)
            Catch ex As Exception
                I = -1
            End Try
        End If

        ' When nothing is found after the start point, the search runs once more from offset 0
        ' before reporting not found.
        Select Case I
            Case -1
                I = f0.Find(text, 0, myFinds)
                If I = -1 Then
                    Dim dr As DialogResult = MessageBox.Show("The specified text was not found.", "Find", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
        End Select

        ' RichTextBox.Find selects the hit, so assigning SelectedText replaces exactly the found
        ' text.
        If I <> -1 Then
            If txtHere = "Replace" Then
                f0.SelectedText = Me.txtReplace.Text
            End If
        End If
    End Sub

    ''' <summary>
    ''' Searches the document text as a plain string from the caret offset. With match case it uses
    ''' IndexOf directly; otherwise it upper-cases both strings. A hit is selected and the caret is
    ''' placed after it. In replace mode the selection is removed and txtReplace is inserted at the
    ''' same offset.
    ''' </summary>
    Private Sub LookForText(ByRef f0 As ICSharpCode.TextEditor.TextEditorControl, ByVal text As String, ByVal matchCase As Boolean, ByVal matchWord As Boolean, ByVal txtHere As String)
        Dim I As Integer
        Dim startPos As Integer
        Dim endPos As Integer
        Dim wrapStart As Integer
        Dim wrapEnd As Integer

        ' The whole-word checks treat a neighbouring ASCII letter or digit as part of a word, so a
        ' match bordered by one is rejected.
        Dim r As New Regex("[A-Za-z0-9]", RegexOptions.Compiled)
        Dim m As Match
        If (text Is Nothing) Then Exit Sub

        ' Moving the caret to the selection start makes the search below find the selected match
        ' again, so Replace acts on it instead of skipping to the next one.
        If (txtHere = "Replace") AndAlso f0.ActiveTextAreaControl.SelectionManager.HasSomethingSelected Then
            f0.ActiveTextAreaControl.Caret.Position = f0.ActiveTextAreaControl.SelectionManager.SelectionCollection(0).StartPosition
        End If

        Do
            If (matchCase) Then
                I = f0.Document.TextContent.IndexOf(text, m_TextEditor.ActiveTextAreaControl.Caret.Offset)
            Else
                I = f0.Document.TextContent.ToUpper.IndexOf(text.ToUpper, m_TextEditor.ActiveTextAreaControl.Caret.Offset)
            End If

            If (I = -1) Then
                ' Nothing after the caret: search again from the start of the document.
                If (matchCase) Then
                    I = f0.Document.TextContent.IndexOf(text, 0)
                Else
                    I = f0.Document.TextContent.ToUpper.IndexOf(text.ToUpper, 0)
                End If
                wrapStart = Math.Min(f0.Document.TextLength, Math.Max(0, I))
                wrapEnd = Math.Min(f0.Document.TextLength, wrapStart + text.Length)
                f0.ActiveTextAreaControl.Document.OffsetToPosition(wrapEnd)
                f0.ActiveTextAreaControl.Caret.Position = f0.Document.OffsetToPosition(wrapEnd)

                ' After wrapping, a failed whole-word check is final: it reports not found instead
                ' of searching further.
                If (matchWord) Then
                    If (wrapStart > 0) Then
                        m = r.Match(f0.Document.TextContent.Substring(wrapStart - 1, 1))
                        If m.Success Then I = -1
                    End If
                    If (I <> -1) AndAlso (wrapEnd < f0.Document.TextLength) Then
                        Try
                            ' The caret now sits at wrapEnd, so this reads the character just
                            ' after the match.
                            m = r.Match(f0.Document.TextContent.Substring(m_TextEditor.ActiveTextAreaControl.Caret.Offset, 1))
                            If m.Success Then I = -1
                        Catch ex As Exception
                            I = -1
                        End Try
                    End If
                End If

                If (I = -1) Then
                    MessageBox.Show("The specified text was not found.", "Find", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                f0.ActiveTextAreaControl.TextArea.SelectionManager.ClearSelection()
                f0.ActiveTextAreaControl.TextArea.SelectionManager.SetSelection( _
                    New ICSharpCode.TextEditor.Document.DefaultSelection(f0.Document, f0.Document.OffsetToPosition(wrapStart), f0.Document.OffsetToPosition(wrapEnd)))
                f0.Refresh()

                ' Removes the selected match and inserts the replacement at its start offset, so
                ' the rest of the document shifts by the difference in length.
                If (txtHere = "Replace") Then
                    f0.ActiveTextAreaControl.SelectionManager.RemoveSelectedText()
                    f0.Document.Insert(wrapStart, Me.txtReplace.Text)
                    f0.ActiveTextAreaControl.Document.OffsetToPosition(wrapStart + Me.txtReplace.Text.Length)
                End If
                Exit Sub
            End If

            ' Clamping keeps both offsets inside the document, with endPos being startPos plus the
            ' length of text.
            startPos = Math.Min(f0.Document.TextLength, Math.Max(0, I))
            endPos = Math.Min(f0.Document.TextLength, startPos + text.Length)
            f0.ActiveTextAreaControl.Document.OffsetToPosition(endPos)
            f0.ActiveTextAreaControl.Caret.Position = f0.Document.OffsetToPosition(endPos)

            ' Take a whole-word search for cat in "concat cat". The first hit, at offset 3, is
            ' rejected because n precedes it, and the caret moves to 6. The next pass finds offset
            ' 7, which has a space before it and the end of the text after it, so 7 to 10 is
            ' selected.
            If (matchWord) Then
                If (startPos > 0) Then
                    m = r.Match(f0.Document.TextContent.Substring(startPos - 1, 1))
                    If m.Success Then I = -1
                End If
                If (I <> -1) AndAlso (endPos < f0.Document.TextLength) Then
                    ' The caret was just set to endPos, so this reads the character following the
                    ' match.
                    m = r.Match(f0.Document.TextContent.Substring(m_TextEditor.ActiveTextAreaControl.Caret.Offset, 1))
                    If m.Success Then I = -1
                End If
            End If
        Loop While (I = -1)

        f0.ActiveTextAreaControl.TextArea.SelectionManager.ClearSelection()
        f0.ActiveTextAreaControl.TextArea.SelectionManager.SetSelection( _
            New ICSharpCode.TextEditor.Document.DefaultSelection(f0.Document, f0.Document.OffsetToPosition(startPos), f0.Document.OffsetToPosition(endPos)))
        f0.Refresh()

        ' BeginUpdate and EndUpdate wrap the removal and insertion so the control repaints once
        ' for both.
        If (txtHere = "Replace") Then
            f0.BeginUpdate()
            f0.ActiveTextAreaControl.SelectionManager.RemoveSelectedText()
            f0.Document.Insert(startPos, Me.txtReplace.Text)
            f0.ActiveTextAreaControl.Document.OffsetToPosition(startPos + Me.txtReplace.Text.Length)
            f0.EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Starts at offset 0 and repeats Find from the current SelectionStart. Find selects each hit,
    ''' and assigning SelectedText replaces it and leaves SelectionStart just after the inserted
    ''' text. For example, replacing a with aa in "a b" moves the start to 2, and the next Find
    ''' returns -1, ending the loop without matching the inserted text again.
    ''' </summary>
    Private Sub ReplaceAllText(ByRef f0 As NotesTextBox, ByVal findText As String, _
        ByVal replaceText As String, ByVal matchCase As Boolean, ByVal matchWord As Boolean)
        Dim myFinds As RichTextBoxFinds
        Dim I As Integer

        If findText Is Nothing Then Exit Sub

        Select Case True
            Case matchCase And matchWord
                myFinds = RichTextBoxFinds.MatchCase Or RichTextBoxFinds.WholeWord
            Case matchCase
                myFinds = RichTextBoxFinds.MatchCase
            Case matchWord
                myFinds = RichTextBoxFinds.WholeWord
            Case Else
                myFinds = RichTextBoxFinds.None
        End Select

        m_NotesTextBox.SelectionStart = 0
        Do
            I = f0.Find(findText, m_NotesTextBox.SelectionStart, myFinds)
            If (I > -1) Then f0.SelectedText = replaceText
        Loop Until (I <= -1)
    End Sub

    Private Sub ReplaceAllText(ByRef f0 As ICSharpCode.TextEditor.TextEditorControl, ByVal findText As String, _
        ByVal replaceText As String, ByVal matchCase As Boolean, ByVal matchWord As Boolean)

        ' Regex.Replace replaces every occurrence in one pass over the whole text, following the
        ' match case and whole word options.
        Dim pattern As String = Regex.Escape(findText)
        ' The lookarounds apply the same ASCII letter-or-digit word rule as the whole-word checks
        ' in LookForText, and Regex.Escape makes the find text literal.
        If (matchWord) Then pattern = "(?<![A-Za-z0-9])" & pattern & "(?![A-Za-z0-9])"
        Dim options As RegexOptions = RegexOptions.None
        If Not (matchCase) Then options = RegexOptions.IgnoreCase
        ' Doubling $ keeps the replacement literal, so $1 is inserted as typed rather than read as
        ' a group reference. Assigning Text replaces the whole document in one step.
        f0.Text = Regex.Replace(f0.Text, pattern, replaceText.Replace("$", "$$"), options)

    End Sub

End Class
