using System.Linq;
using System.Windows.Media.Media3D;

namespace IXRARIX.UI.Graphics
{
    /// <summary>
    /// A label a visual asks the text canvas to draw: its lines, the model point it hangs from,
    /// the spacing between lines in model units and, for text laid along a member, its direction.
    /// Location3D is a field so callers can move it in place.
    /// </summary>
    public class GraphicText
    {
        public string[] Paragraph = new string[0];

        public Point3D Location3D;

        public double LineSpacing;

        public IXRARIX.Core.Geometry.Vector3D Vector;

        /// <summary>
        /// Whether there is a line to show.
        /// </summary>
        public bool HasText => Paragraph != null && Paragraph.Any(l => !string.IsNullOrEmpty(l));
    }
}
