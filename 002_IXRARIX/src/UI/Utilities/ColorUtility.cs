using System.Windows.Media;
using IXRARIX.Core.Utility;

namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// Turns the program's plain colours into WPF colours where they are drawn.
    /// </summary>
    public static class ColorUtility
    {
        public static Color ToMediaColor(this IXRARIXColor color)
        {
            return Color.FromArgb(color.A, color.R, color.G, color.B);
        }
    }
}
