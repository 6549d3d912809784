// Stand-in for the UtilityLibrary.WinControls controls of the outside UtilityLibrary control
// library: ListViewEx, TextBoxEx, TextComboBox, FontComboBox, ButtonEx, NotifyIconEx and FileIcon.
// Written from the program's calls only; plain managed WinForms, no P/Invoke.
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace UtilityLibrary.WinControls
{
    // A ListView; the extra properties are set by designer code and are cosmetic.
    public class ListViewEx : ListView
    {
        public Color CheckBookEvenRowBackColor { get; set; }
        public Color CheckBookEvenRowForeColor { get; set; }
        public Color CheckBookOddRowBackColor { get; set; }
        public Color CheckBookOddRowForeColor { get; set; }
        public bool CheckBookLookEnabled { get; set; }
        public Color HeaderColor { get; set; }
        public ImageList HeaderImageList { get; set; }
        public bool PaintSortedColumnBackground { get; set; }
        public bool SortingEnabled { get; set; }
        public SortOrder SortOrder { get; set; }
        // The program spells it "fileTypeIcon"; VB is case-insensitive.
        public bool FileTypeIcon { get; set; }
    }

    public class TextBoxEx : TextBox
    {
    }

    public class ButtonEx : Button
    {
    }

    // A ComboBox that also draws its own items when DrawMode is owner-draw.
    public class TextComboBox : ComboBox
    {
        public bool ToolBarUse { get; set; }

        public void SetFontHeight(int height)
        {
            ItemHeight = height;
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();
            if (e.Index >= 0 && e.Index < Items.Count)
                TextRenderer.DrawText(e.Graphics, GetItemText(Items[e.Index]), e.Font, e.Bounds, e.ForeColor,
                    TextFormatFlags.Left | TextFormatFlags.VerticalCenter | TextFormatFlags.NoPrefix);
            e.DrawFocusRectangle();
            base.OnDrawItem(e);
        }
    }

    // A ComboBox that fills itself with the names of the installed font families.
    public class FontComboBox : ComboBox
    {
        public FontComboBox()
        {
            foreach (FontFamily family in FontFamily.Families)
                Items.Add(family.Name);
        }
    }

    // A tray icon: wraps NotifyIcon.
    public class NotifyIconEx : Component
    {
        private readonly NotifyIcon icon = new NotifyIcon();

        public NotifyIconEx() { icon.DoubleClick += (s, e) => DoubleClick?.Invoke(this, e); }

        public NotifyIconEx(IContainer container) : this() { container?.Add(this); }

        public event EventHandler DoubleClick;

        public ContextMenu ContextMenu { get { return icon.ContextMenu; } set { icon.ContextMenu = value; } }
        public Icon Icon { get { return icon.Icon; } set { icon.Icon = value; } }
        public string Text { get { return icon.Text; } set { icon.Text = value; } }
        public bool Visible { get { return icon.Visible; } set { icon.Visible = value; } }

        protected override void Dispose(bool disposing)
        {
            if (disposing) icon.Dispose();
            base.Dispose(disposing);
        }
    }

    // The shell's type name and icon of a file. There is no shell here: the type name is built
    // from the extension, and the icon is the generic application icon.
    public class FileIcon
    {
        private readonly string fileName;

        public FileIcon(string fileName, int flags)
        {
            this.fileName = fileName ?? "";
            TypeName = "";
        }

        public Icon ShellIcon { get; private set; }
        public string TypeName { get; private set; }

        public void GetInfo()
        {
            string ext = "";
            try { ext = Path.GetExtension(fileName).TrimStart('.'); } catch (ArgumentException) { }
            TypeName = ext.Length > 0 ? ext.ToUpperInvariant() + " File" : "File";
            ShellIcon = SystemIcons.Application;
        }
    }
}
