// Stand-in for Crownwood.Magic.Controls (TabControl, TabPage) of the outside Magic control
// library. Written from the program's calls only, on the WinForms tab control: pages really
// switch through SelectedIndex/SelectedTab; SelectionChanged follows the selection; a middle
// click on the tabs raises ClosePressed. The look properties are kept as set.
using System;
using System.Windows.Forms;

namespace Crownwood.Magic.Controls
{
    public class TabControl : System.Windows.Forms.TabControl
    {
        public enum VisualAppearance { MultiForm, MultiDocument }

        public event EventHandler ClosePressed;
        public event EventHandler SelectionChanged;

        public new VisualAppearance Appearance { get; set; }
        public bool IDEPixelArea { get; set; }
        public bool IDEPixelBorder { get; set; }

        public bool PositionTop
        {
            get { return Alignment == TabAlignment.Top; }
            set { Alignment = value ? TabAlignment.Top : TabAlignment.Bottom; }
        }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
            SelectionChanged?.Invoke(this, e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (e.Button == MouseButtons.Middle) ClosePressed?.Invoke(this, EventArgs.Empty);
        }
    }

    public class TabPage : System.Windows.Forms.TabPage
    {
        // The caption on the tab.
        public string Title { get { return Text; } set { Text = value; } }
        public bool Selected { get; set; }
        public bool Disabled { get; set; }
    }
}
