// Stand-in for UtilityLibrary.CommandBars (ToolBarEx, ToolBarItem, ToolBarItemStyle, ReBar) of the
// outside UtilityLibrary control library. Written from the program's calls only, on ToolStrip:
// items addressed by position, Click raised with the item as sender, Enabled/Checked/Image read
// back as set, a hosted combo box, and ItemRectangle in toolbar client coordinates.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace UtilityLibrary.CommandBars
{
    /// <summary>
    /// Each ToolBarItem builds its ToolStripItem on first use of UI, from Style and ComboBox (a
    /// ComboBox style without a combo box gives a plain button), and its setters copy state onto
    /// that item through Apply; setting Style or ComboBox after that builds a new item, which
    /// ToolBarEx.ReplaceItem puts at the old one's index so positions stay in step with
    /// ToolBarItemCollection. ReBar wraps its bands into rows, left to right, and takes the rows'
    /// total height.
    /// </summary>
    public enum ToolBarItemStyle { PushButton, ToggleButton, DropDownButton, Separator, ComboBox }

    public class ToolBarItem : Component
    {
        private ToolStripItem ui;
        internal ToolBarEx Owner;
        private ToolBarItemStyle style;
        private bool enabled = true, isChecked;
        private Image image;
        private string text = "", toolTip = "";
        private ComboBox comboBox;

        public event EventHandler Click;

        public object Tag { get; set; }

        public ToolBarItemStyle Style { get { return style; } set { style = value; Rebuild(); } }
        public ComboBox ComboBox { get { return comboBox; } set { comboBox = value; Rebuild(); } }
        public bool Enabled { get { return enabled; } set { enabled = value; Apply(); } }
        public bool Checked { get { return isChecked; } set { isChecked = value; Apply(); } }
        public Image Image { get { return image; } set { image = value; Apply(); } }
        public string Text { get { return text; } set { text = value ?? ""; Apply(); } }
        public string ToolTip { get { return toolTip; } set { toolTip = value ?? ""; Apply(); } }

        // Bounds of the item in the client coordinates of its toolbar.
        public Rectangle ItemRectangle { get { return ui != null ? ui.Bounds : Rectangle.Empty; } }

        protected virtual void OnClick(EventArgs e) { Click?.Invoke(this, e); }

        internal ToolStripItem UI
        {
            get
            {
                if (ui == null) { ui = Create(); Apply(); }
                return ui;
            }
        }

        private ToolStripItem Create()
        {
            ToolStripItem item;
            if (style == ToolBarItemStyle.Separator) return new ToolStripSeparator();
            if (style == ToolBarItemStyle.ComboBox && comboBox != null) item = new ToolStripControlHost(comboBox);
            else if (style == ToolBarItemStyle.DropDownButton) item = new ToolStripDropDownButton();
            else item = new ToolStripButton();
            item.Click += (s, e) => OnClick(e);
            return item;
        }

        private void Rebuild()
        {
            if (ui == null) return;
            ToolStripItem old = ui;
            ui = null;
            if (Owner != null) Owner.ReplaceItem(old, UI);
        }

        private void Apply()
        {
            if (ui == null) return;
            ui.Enabled = enabled;
            ui.ToolTipText = toolTip;
            if (ui is ToolStripControlHost || ui is ToolStripSeparator) return;
            ui.Image = image;
            ui.Text = text;
            if (ui is ToolStripButton button) button.Checked = isChecked;
        }
    }

    public class ToolBarItemCollection : IEnumerable
    {
        private readonly List<ToolBarItem> list = new List<ToolBarItem>();
        private readonly ToolBarEx owner;

        internal ToolBarItemCollection(ToolBarEx owner) { this.owner = owner; }

        public ToolBarItem this[int index] { get { return list[index]; } }

        public int Count { get { return list.Count; } }

        public void Add(ToolBarItem item)
        {
            list.Add(item);
            item.Owner = owner;
            owner.BaseItems.Add(item.UI);
        }

        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    // A toolbar whose items are ToolBarItems, addressed by position.
    public class ToolBarEx : ToolStrip
    {
        public ToolBarEx()
        {
            GripStyle = ToolStripGripStyle.Hidden;
            Items = new ToolBarItemCollection(this);
        }

        public new ToolBarItemCollection Items { get; }

        internal ToolStripItemCollection BaseItems { get { return base.Items; } }

        internal void ReplaceItem(ToolStripItem old, ToolStripItem item)
        {
            int index = base.Items.IndexOf(old);
            if (index < 0) return;
            base.Items.RemoveAt(index);
            base.Items.Insert(index, item);
        }
    }

    public class BandCollection
    {
        private readonly ReBar owner;

        internal BandCollection(ReBar owner) { this.owner = owner; }

        public void Add(Control band)
        {
            band.Dock = DockStyle.None;
            owner.Controls.Add(band);
        }
    }

    // A bar that lays its bands (toolbars) out in rows and takes the height of those rows.
    public class ReBar : Panel
    {
        public ReBar()
        {
            Dock = DockStyle.Top;
            Bands = new BandCollection(this);
        }

        public BandCollection Bands { get; }

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            int x = 0, y = 0, rowHeight = 0;
            foreach (Control band in Controls)
            {
                Size size = band.PreferredSize;
                if (x > 0 && x + size.Width > ClientSize.Width) { x = 0; y += rowHeight; rowHeight = 0; }
                band.SetBounds(x, y, size.Width, size.Height);
                x += size.Width;
                rowHeight = Math.Max(rowHeight, size.Height);
            }
            if (y + rowHeight > 0 && Height != y + rowHeight) Height = y + rowHeight;
        }
    }
}
