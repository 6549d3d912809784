// Stand-in for PinkieControls.ButtonXP (the XP-styled button of the outside PinkieControls library).
// Written from the program's calls: a plain Button with its Scheme, DefaultScheme and Hint properties.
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

        protected override void Dispose(bool disposing)
        {
            if (disposing && toolTip != null) toolTip.Dispose();
            base.Dispose(disposing);
        }
    }
}
