// Stand-in for vbAccelerator.Components.ImageList.ImageListDrag (the outside vbAccelerator
// drag-image helper over comctl32). Written from the program's calls; the drag image is cosmetic
// feedback only, so the calls draw nothing.
namespace vbAccelerator.Components.ImageList
{
    public class ImageListDrag
    {
        // The program spells it "Imagelist"; VB is case-insensitive.
        public System.Windows.Forms.ImageList Imagelist { get; set; }

        public void StartDrag(int index, int xOffset, int yOffset) { }

        public void DragDrop() { }

        public void CompleteDrag() { }

        public void HideDragImage(bool hide) { }
    }
}
