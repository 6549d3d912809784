// Stand-in for PinkieControls.ButtonXP (the XP-styled button of the outside PinkieControls library).
// Written from the program's calls: a Button that draws its own caption, with its Scheme, DefaultScheme and Hint properties.
using System.Drawing;
using System.Windows.Forms;

namespace PinkieControls
{
    public class ButtonXP : Button
    {
        public enum Schemes { Blue, OliveGreen, XP }

        private string hint = "";
        private ToolTip toolTip;

        public Schemes Scheme { get; set; }
        public bool DefaultScheme { get; set; }

        // The hint is shown as the button's tooltip.
        public string Hint
        {
            get { return hint; }
            set
            {
                hint = value ?? "";
                if (toolTip == null && hint.Length > 0) toolTip = new ToolTip();
                if (toolTip != null) toolTip.SetToolTip(this, hint);
            }
        }

        // ButtonXP draws its caption centred on the whole face. Mono's Button leaves the caption out
        // where the font's line is taller than the button less 4 pixels a side (64x21 in Tahoma).
        private bool painting;

        public override string Text { get { return painting ? "" : base.Text; } set { base.Text = value; } }

        protected override void OnPaint(PaintEventArgs e)
        {
            painting = true;
            try { base.OnPaint(e); } finally { painting = false; }
            TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, Enabled ? ForeColor : SystemColors.GrayText,
                TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && toolTip != null) toolTip.Dispose();
            base.Dispose(disposing);
        }
    }
}
