''' <summary>
''' Hosts a text editor that fills the form, with a rebar toolbar on top holding OK, Cancel and Find
''' buttons. The editor is created in the constructor, but it is only placed and has its events
''' wired in the Load handler. OK and Cancel set the form's DialogResult before closing, so a caller
''' can read which one was chosen. The toolbar Find button, Ctrl+F and the right-click menu all open
''' a new find/replace window tied to the editor. Caret moves, caret mode changes and text edits all
''' rewrite the position text in sbp2 and the INS/OVR text in sbp3.
''' </summary>
Public Class WebEditorForm

    Private MainToolBar As UtilityLibrary.CommandBars.ToolBarEx = Nothing
    Private ReBar As New UtilityLibrary.CommandBars.ReBar
    Private FindDialog As FindReplaceForm
    Friend Shadows ContextMenu As Crownwood.Magic.Menus.PopupMenu = Nothing

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The editor must exist before Load runs, because the Load handler docks it and hooks its
        ' events.
        tacCode = New ICSharpCode.TextEditor.TextEditorControl

        'Add any initialization after the InitializeComponent() call
        AddHandler MyBase.Load, AddressOf WebEditorForm_Load
    End Sub

    ''' <summary>
    ''' Places the editor, builds the toolbar (OK, Cancel, Find) and the editor's shortcut menu,
    ''' and wires the editor's events to the status bar handlers.
    ''' </summary>
    Private Sub WebEditorForm_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        tacCode.Dock = DockStyle.Fill
        Me.Controls.Add(tacCode)
        tacCode.BringToFront()

        MainToolBar = New UtilityLibrary.CommandBars.ToolBarEx()
        MainToolBar.Name = "MainToolBar"
        AddToolItem(AddressOf btnOK_Click, "tbbOK", "OK")
        AddToolItem(AddressOf btnCancel_Click, "tbbCancel", "Cancel")
        AddToolItem(AddressOf NewHTMOpen, "tbbFind", "Find...")
        ReBar.Bands.Add(MainToolBar)
        ReBar.Dock = DockStyle.Top
        Me.Controls.Add(ReBar)

        ContextMenu = New Crownwood.Magic.Menus.PopupMenu()
        Dim findCommand As New Crownwood.Magic.Menus.MenuCommand("Find...")
        AddHandler findCommand.Click, AddressOf NewHTMOpen
        ContextMenu.MenuCommands.Add(findCommand)

        AddHandler tacCode.MouseUp, AddressOf tacCode_MouseUp
        AddHandler tacCode.KeyDown, AddressOf TacCode_KeyDown
        ' These handlers attach to the text area that is active at load time.
        AddHandler tacCode.ActiveTextAreaControl.Caret.PositionChanged, AddressOf CaretChanged
        AddHandler tacCode.ActiveTextAreaControl.Caret.CaretModeChanged, AddressOf CaretModeChanged
        AddHandler tacCode.TextChanged, AddressOf EditorTextChanged
        ' Fills sbp2 and sbp3 once, so both show values before the first edit or caret move.
        EditorTextChanged(Nothing, Nothing)
    End Sub

    Private Sub AddToolItem(ByVal handler As EventHandler, ByVal tag As String, ByVal caption As String)
        Dim item As UtilityLibrary.CommandBars.ToolBarItem = MainForm.CreateToolBarItem(New UtilityLibrary.CommandBars.ToolBarItem(), UtilityLibrary.CommandBars.ToolBarItemStyle.PushButton, handler, tag, caption)
        item.Text = caption
        MainToolBar.Items.Add(item)
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, _
    ByVal e As EventArgs)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, _
    ByVal e As EventArgs)
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub NewHTMOpen(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Closes any find window already open, so this field only ever tracks the latest one.
        If Me.FindDialog Is Nothing Then

        Else
            Me.FindDialog.Close()
        End If

        Me.FindDialog = New FindReplaceForm(Me.tacCode, Me.Bounds)

        Me.FindDialog._documentType = "Code"
        Me.FindDialog._showReplaceRow = True

        ' Making the find window owned keeps it above the editor, and it closes when the editor
        ' closes.
        Me.AddOwnedForm(Me.FindDialog)
        Me.FindDialog.Show()
    End Sub

    Private Sub tacCode_MouseUp(ByVal sender As Object, _
    ByVal e As MouseEventArgs)
        '-----------------------------------------------------------------------
        'Crownwood.Magic.Menus.PopupMenu.TrackPopup exam for this method
        'set the top-left position of the pop-up, relative to the screen
        '-----------------------------------------------------------------------
        If e.Button = MouseButtons.Right Then
            ' TrackPopup expects screen coordinates, but e.X and e.Y are relative to the editor,
            ' so they are converted first.
            Me.ContextMenu.TrackPopup(Me.tacCode.PointToScreen(New Point(e.X, e.Y)))
        End If
    End Sub

    Private Sub TacCode_KeyDown(ByVal sender As Object, _
    ByVal e As KeyEventArgs)
        '-----------------------------------------------------------------------
        'key support
        '-----------------------------------------------------------------------
        If e.Control AndAlso e.KeyCode = Keys.F Then
            Me.NewHTMOpen(Me, Nothing)
        End If
    End Sub

    Private Sub CaretChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim currentDoc As ICSharpCode.TextEditor.Document.IDocument = Me.tacCode.ActiveTextAreaControl.Document
        Dim currentCaret As ICSharpCode.TextEditor.Caret = Me.tacCode.ActiveTextAreaControl.Caret

        ' The result is zero-based, with X as the column and Y as the line, which is why 1 is
        ' added to each below.
        Dim caretAt As Point = currentDoc.OffsetToPosition(currentCaret.Offset)

        Dim currentLine As ICSharpCode.TextEditor.Document.LineSegment = _
        Me.tacCode.Document.GetLineSegment(caretAt.Y)

        ' Ch is the caret offset minus the line's start offset, plus 1. For example, a line
        ' starting at offset 40 with the caret at 43 gives Ch 4. Each number is left-aligned in a
        ' 12-character field.
        Me.sbp2.Text = String.Format("Ln {0,-12} Col {1,-12} Ch {2,-12}", _
        caretAt.Y + 1, _
        caretAt.X + 1, _
        CInt(Me.tacCode.ActiveTextAreaControl.Caret.Offset) - CInt(currentLine.Offset) + 1)
    End Sub

    Private Sub CaretModeChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim bIsInsertMode As Boolean = Me.tacCode.ActiveTextAreaControl.Caret.CaretMode = ICSharpCode.TextEditor.CaretMode.InsertMode
        ' IIf returns Object, so CStr converts the chosen text.
        Me.sbp3.Text = CStr(IIf(bIsInsertMode, "INS", "OVR"))
    End Sub

    Private Sub EditorTextChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Text edits can move the caret, so both status texts are refreshed together.
        CaretChanged(Nothing, Nothing)
        CaretModeChanged(Nothing, Nothing)
    End Sub
End Class
