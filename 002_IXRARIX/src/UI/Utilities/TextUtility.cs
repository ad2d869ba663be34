using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using IXRARIX.Core.Utility;

namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// Applies a font preference to WPF text.
    /// </summary>
    public static class TextUtility
    {
        /// <summary>
        /// Sets the text block's family, size (points to device-independent pixels) and style.
        /// </summary>
        public static void SetTextBlockFont(IXRARIXFont font, TextBlock textBlock)
        {
            textBlock.FontFamily = new FontFamily(font.Name);
            textBlock.FontSize = font.Size * 96.0 / 72.0;
            textBlock.FontWeight = font.Bold ? FontWeights.Bold : FontWeights.Normal;
            textBlock.FontStyle = font.Italic ? FontStyles.Italic : FontStyles.Normal;
        }
    }
}
