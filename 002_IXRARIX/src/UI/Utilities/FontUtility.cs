using System.Drawing;
using IXRARIX.Core.Utility;

namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// Turns the program's plain fonts into the fonts the drawing code takes.
    /// </summary>
    public static class FontUtility
    {
        /// <summary>
        /// The style flags have the values of System.Drawing's (Bold 1, Italic 2).
        /// </summary>
        public static Font ToDrawingFont(this IXRARIXFont font)
        {
            return new Font(font.Name, (float)font.Size, (FontStyle)font.Style);
        }
    }
}
