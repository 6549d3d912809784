// Stand-in for the ICSharpCode.TextEditor code editor control, which no package registry serves
// here. Written from CodeLib's calls only: a plain-text editor on a WinForms TextBox (no syntax
// colouring), with the document model (offsets, lines, caret, selection, undo, change events)
// that CodeLib's status bar, find/replace and save code use.
using System;
using System.Drawing;
using System.Windows.Forms;
using ICSharpCode.TextEditor.Document;

namespace ICSharpCode.TextEditor
{
    public enum CaretMode { InsertMode, OverwriteMode }

    public class TextEditorControl : UserControl
    {
        readonly TextAreaControl area = new TextAreaControl();
        readonly ITextEditorProperties properties = new DefaultTextEditorProperties();

        public TextEditorControl()
        {
            area.Dock = DockStyle.Fill;
            Controls.Add(area);
            var box = area.TextArea;
            box.TextChanged += (s, e) => OnTextChanged(e);
            box.MouseDown += (s, e) => OnMouseDown(ToEditor(e));
            box.MouseUp += (s, e) => OnMouseUp(ToEditor(e));
            box.KeyDown += (s, e) => OnKeyDown(e);
            box.KeyUp += (s, e) => OnKeyUp(e);
            OptionsChanged();
        }

        MouseEventArgs ToEditor(MouseEventArgs e)
        {
            var p = PointToClient(area.TextArea.PointToScreen(e.Location));
            return new MouseEventArgs(e.Button, e.Clicks, p.X, p.Y, e.Delta);
        }

        public IDocument Document => area.Document;
        public TextAreaControl ActiveTextAreaControl => area;
        public ITextEditorProperties TextEditorProperties => properties;

        public override string Text
        {
            get => area.Document.TextContent;
            set => area.Document.TextContent = value;
        }

        // Only the font applies to a plain TextBox; the other options are display features.
        public void OptionsChanged() => area.TextArea.Font = properties.Font;

        // Repainting is immediate on a TextBox, so there is nothing to batch.
        public void BeginUpdate() { }
        public void EndUpdate() { }

        public void Undo() => area.Doc.Undo();
        public void Redo() => area.Doc.Redo();
    }

    public class TextAreaControl : Panel
    {
        internal readonly DefaultDocument Doc;

        public TextAreaControl()
        {
            TextArea = new TextArea { Dock = DockStyle.Fill };
            Controls.Add(TextArea);
            Doc = new DefaultDocument(TextArea);
            Caret = new Caret(TextArea, Doc);
            Doc.Caret = Caret;
            TextArea.SelectionManager = SelectionManager = new SelectionManager(TextArea, Doc);
            TextArea.Doc = Doc;
        }

        public TextArea TextArea { get; }
        public IDocument Document => Doc;
        public Caret Caret { get; }
        public SelectionManager SelectionManager { get; }
    }

    public class TextArea : TextBox
    {
        internal DefaultDocument Doc;

        public TextArea()
        {
            Multiline = true;
            AcceptsReturn = true;
            AcceptsTab = true;
            WordWrap = false;
            HideSelection = false;
            ScrollBars = ScrollBars.Both;
            MaxLength = int.MaxValue;
            // The editor has no menu of its own (Mono's TextBox shows one before the owner's MouseUp).
            ContextMenu = null;
        }

        // Mono counts a line break inside a multi-line selection as more characters than the text holds.
        public override int SelectionLength { get => SelectedText.Length; set => base.SelectionLength = value; }

        public SelectionManager SelectionManager { get; internal set; }
        public TextAreaClipboardHandler ClipboardHandler => new TextAreaClipboardHandler(this);

        // Ctrl+Z / Ctrl+Y go to the document's undo stack, not the TextBox's one-step undo.
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            if (keyData == (Keys.Control | Keys.Z) || keyData == (Keys.Control | Keys.Y))
            {
                if (!ReadOnly) { if (keyData == (Keys.Control | Keys.Z)) Doc.Undo(); else Doc.Redo(); }
                return true;
            }
            return base.ProcessCmdKey(ref msg, keyData);
        }

        protected override void OnKeyUp(KeyEventArgs e) { base.OnKeyUp(e); Doc.Caret.OnPositionChanged(); }
        protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e); Doc.Caret.OnPositionChanged(); }
    }

    public class Caret
    {
        readonly TextArea box;
        readonly DefaultDocument document;

        internal Caret(TextArea box, DefaultDocument document) { this.box = box; this.document = document; }

        // The caret sits at the end of the selection (where TextBox.Select leaves it).
        public int Offset => box.SelectionStart + box.SelectionLength;

        // X = column, Y = line, both zero-based. Setting it moves the caret and clears the selection.
        public Point Position
        {
            get => document.OffsetToPosition(Offset);
            set { box.Select(document.PositionToOffset(value), 0); OnPositionChanged(); }
        }

        public int Line => Position.Y;
        public int Column => Position.X;

        // A TextBox only inserts, so the mode never changes.
        public CaretMode CaretMode => CaretMode.InsertMode;

        public event EventHandler PositionChanged;
        public event EventHandler CaretModeChanged;

        internal void OnPositionChanged() => PositionChanged?.Invoke(this, EventArgs.Empty);
    }

    // The editor's edit commands, shaped as event handlers so a menu or toolbar can call them.
    public class TextAreaClipboardHandler
    {
        readonly TextArea box;
        internal TextAreaClipboardHandler(TextArea box) { this.box = box; }
        public void Cut(object sender, EventArgs e) => box.Cut();
        public void Copy(object sender, EventArgs e) => box.Copy();
        public void Paste(object sender, EventArgs e) => box.Paste();
        public void Delete(object sender, EventArgs e) => box.SelectionManager.RemoveSelectedText();
        public void SelectAll(object sender, EventArgs e) => box.SelectAll();
    }
}
