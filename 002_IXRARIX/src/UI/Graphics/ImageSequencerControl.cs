using System.Windows.Controls;

namespace IXRARIX.UI.Graphics
{
    /// <summary>
    /// The place over a view where a sequence of images (an animation of the view) is shown, one
    /// image at a time. Empty until a sequence is given to it.
    /// </summary>
    public class ImageSequencerControl : Image
    {
    }
}
