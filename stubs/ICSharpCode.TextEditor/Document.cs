// Stand-in for the document model of the ICSharpCode.TextEditor code editor (see
// TextEditorControl.cs). The text lives in the TextArea (a TextBox); offsets count every
// character of the text, line breaks (\r\n, \n or \r) included.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace ICSharpCode.TextEditor.Document
{
    public delegate void DocumentEventHandler(object sender, DocumentEventArgs e);

    public class DocumentEventArgs : EventArgs
    {
        /// <summary>
        /// The event args carry only the document here; the real DocumentEventArgs also give the
        /// offset, length and text of the change.
        /// </summary>
        public DocumentEventArgs(IDocument document) { Document = document; }
        public IDocument Document { get; }
    }

    public interface IDocument
    {
        string TextContent { get; set; }
        int TextLength { get; }
        bool ReadOnly { get; set; }
        IHighlightingStrategy HighlightingStrategy { get; set; }
        UndoStack UndoStack { get; }
        LineSegment GetLineSegment(int lineNumber);
        Point OffsetToPosition(int offset);
        int PositionToOffset(Point position);
        void Insert(int offset, string text);
        event DocumentEventHandler DocumentChanged;
    }

    /// <summary>
    /// A line here knows only its start offset; the real LineSegment also gives its length and the
    /// length of its line break.
    /// </summary>
    public class LineSegment
    {
        internal LineSegment(int offset) { Offset = offset; }
        public int Offset { get; }
    }

    public class UndoStack
    {
        /// <summary>
        /// Each undo entry is the whole text as it was before a change, pushed on every
        /// TextChanged; the real UndoStack holds one operation per edit.
        /// </summary>
        internal readonly Stack<string> Undos = new Stack<string>(), Redos = new Stack<string>();
        public bool CanUndo => Undos.Count > 0;
        public bool CanRedo => Redos.Count > 0;
        public void ClearAll() { Undos.Clear(); Redos.Clear(); }
    }

    internal class DefaultDocument : IDocument
    {
        readonly TextArea box;
        readonly UndoStack undoStack = new UndoStack();
        internal Caret Caret;
        string last = "";
        bool restoring;

        internal DefaultDocument(TextArea box)
        {
            this.box = box;
            box.TextChanged += (s, e) =>
            {
                string now = box.Text;
                if (now == last) return;
                if (!restoring) { undoStack.Undos.Push(last); undoStack.Redos.Clear(); }
                last = now;
                DocumentChanged?.Invoke(this, new DocumentEventArgs(this));
            };
        }

        public event DocumentEventHandler DocumentChanged;

        // Setting the whole text starts a new undo history.
        public string TextContent
        {
            get => box.Text;
            set { SetText(value ?? "", 0); undoStack.ClearAll(); }
        }

        public int TextLength => box.Text.Length;
        public bool ReadOnly { get => box.ReadOnly; set => box.ReadOnly = value; }
        public IHighlightingStrategy HighlightingStrategy { get; set; } = HighlightingStrategyFactory.CreateHighlightingStrategy("Default");
        public UndoStack UndoStack => undoStack;

        // Offsets at which each line starts.
        List<int> LineStarts()
        {
            string t = box.Text;
            var starts = new List<int> { 0 };
            for (int i = 0; i < t.Length; i++)
            {
                if (t[i] == '\r' && i + 1 < t.Length && t[i + 1] == '\n') i++;
                if (t[i] == '\r' || t[i] == '\n') starts.Add(i + 1);
            }
            return starts;
        }

        public LineSegment GetLineSegment(int lineNumber)
        {
            var starts = LineStarts();
            // A line number out of range is clamped to the first or last line here, where the real
            // document throws.
            return new LineSegment(starts[Math.Max(0, Math.Min(lineNumber, starts.Count - 1))]);
        }

        public Point OffsetToPosition(int offset)
        {
            offset = Math.Max(0, Math.Min(offset, box.Text.Length));
            var starts = LineStarts();
            int line = starts.Count - 1;
            while (starts[line] > offset) line--;
            return new Point(offset - starts[line], line);
        }

        public int PositionToOffset(Point position)
        {
            var starts = LineStarts();
            int line = Math.Max(0, Math.Min(position.Y, starts.Count - 1));
            return Math.Min(starts[line] + Math.Max(0, position.X), box.Text.Length);
        }

        // The caret keeps its place in the text: it moves on when the insertion is at or before it.
        public void Insert(int offset, string text)
        {
            int caret = Caret.Offset;
            SetText(box.Text.Insert(offset, text), caret >= offset ? caret + text.Length : caret);
        }

        internal void Remove(int offset, int length) => SetText(box.Text.Remove(offset, length), offset);

        internal void Undo() { if (undoStack.CanUndo) Restore(undoStack.Redos, undoStack.Undos.Pop()); }
        internal void Redo() { if (undoStack.CanRedo) Restore(undoStack.Undos, undoStack.Redos.Pop()); }

        void Restore(Stack<string> other, string text)
        {
            string current = box.Text;
            int caret = Caret.Offset;
            restoring = true;
            try { SetText(text, caret); } finally { restoring = false; }
            other.Push(current);
        }

        void SetText(string text, int caret)
        {
            box.Text = text;
            box.Select(Math.Min(caret, text.Length), 0);
            Caret.OnPositionChanged();
        }
    }

    public class SelectionManager
    {
        readonly TextArea box;
        readonly DefaultDocument document;

        internal SelectionManager(TextArea box, DefaultDocument document) { this.box = box; this.document = document; }

        public string SelectedText => box.SelectedText;

        public bool HasSomethingSelected => box.SelectionLength > 0;

        // The one selection the TextBox holds, or none.
        public List<DefaultSelection> SelectionCollection
        {
            get
            {
                var list = new List<DefaultSelection>();
                if (HasSomethingSelected)
                    list.Add(new DefaultSelection(document, document.OffsetToPosition(box.SelectionStart), document.OffsetToPosition(box.SelectionStart + box.SelectionLength)));
                return list;
            }
        }

        public void ClearSelection() => box.Select(box.SelectionStart + box.SelectionLength, 0);

        // The caret ends up at the end of the selection.
        public void SetSelection(DefaultSelection selection)
        {
            int start = document.PositionToOffset(selection.StartPosition);
            int end = document.PositionToOffset(selection.EndPosition);
            box.Select(Math.Min(start, end), Math.Abs(end - start));
        }

        public void RemoveSelectedText()
        {
            if (box.SelectionLength > 0) document.Remove(box.SelectionStart, box.SelectionLength);
        }
    }

    public class DefaultSelection
    {
        /// <summary>
        /// The document argument is ignored here; the real DefaultSelection keeps it to work out
        /// the selection's offset and length.
        /// </summary>
        public DefaultSelection(IDocument document, Point startPosition, Point endPosition)
        {
            StartPosition = startPosition;
            EndPosition = endPosition;
        }

        public Point StartPosition { get; }
        public Point EndPosition { get; }
    }

    public interface ITextEditorProperties
    {
        bool AllowCaretBeyondEOL { get; set; }
        bool AutoInsertCurlyBracket { get; set; }
        bool ConvertTabsToSpaces { get; set; }
        bool EnableFolding { get; set; }
        Font Font { get; set; }
        bool HideMouseCursor { get; set; }
        bool ShowHorizontalRuler { get; set; }
        bool ShowInvalidLines { get; set; }
        bool ShowLineNumbers { get; set; }
        bool ShowEOLMarker { get; set; }
        bool ShowMatchingBracket { get; set; }
        bool ShowSpaces { get; set; }
        bool ShowTabs { get; set; }
        bool ShowVerticalRuler { get; set; }
        int TabIndent { get; set; }
        bool UseAntiAliasedFont { get; set; }
        int VerticalRulerRow { get; set; }
    }

    internal class DefaultTextEditorProperties : ITextEditorProperties
    {
        public bool AllowCaretBeyondEOL { get; set; }
        public bool AutoInsertCurlyBracket { get; set; }
        public bool ConvertTabsToSpaces { get; set; }
        public bool EnableFolding { get; set; }
        public Font Font { get; set; } = new Font(FontFamily.GenericMonospace, 10f);
        public bool HideMouseCursor { get; set; }
        public bool ShowHorizontalRuler { get; set; }
        public bool ShowInvalidLines { get; set; }
        public bool ShowLineNumbers { get; set; }
        public bool ShowEOLMarker { get; set; }
        public bool ShowMatchingBracket { get; set; }
        public bool ShowSpaces { get; set; }
        public bool ShowTabs { get; set; }
        public bool ShowVerticalRuler { get; set; }
        public int TabIndent { get; set; } = 4;
        public bool UseAntiAliasedFont { get; set; }
        public int VerticalRulerRow { get; set; } = 80;
    }

    public interface IHighlightingStrategy
    {
        string Name { get; }
    }

    // Colouring is not drawn by the TextBox; a strategy only keeps the syntax name it was made for.
    public static class HighlightingStrategyFactory
    {
        public static IHighlightingStrategy CreateHighlightingStrategy(string name) => new NamedStrategy(name);

        class NamedStrategy : IHighlightingStrategy
        {
            internal NamedStrategy(string name) { Name = name; }
            public string Name { get; }
        }
    }
}
