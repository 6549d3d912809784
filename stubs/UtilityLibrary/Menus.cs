// Stand-in for UtilityLibrary.Menus (ContextMenuEx and MenuItemEx) of the outside UtilityLibrary
// control library. Written from the program's calls only.
using System.Windows.Forms;

namespace UtilityLibrary.Menus
{
    public class ContextMenuEx : ContextMenu
    {
        public ImageList ImagesList { get; set; }
    }

    // The program asks for OwnerDraw; the flag is kept but the item is drawn by the menu itself,
    // so its text always shows.
    public class MenuItemEx : MenuItem
    {
        public new bool OwnerDraw { get; set; }
    }
}
