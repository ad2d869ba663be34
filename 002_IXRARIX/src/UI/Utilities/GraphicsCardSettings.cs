using System.Windows;
using System.Windows.Interop;
using System.Windows.Media;

namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// Chooses how a window is drawn from what the graphics card offers.
    /// </summary>
    public static class GraphicsCardSettings
    {
        /// <summary>
        /// On a card without hardware acceleration (render tier 0) the window is drawn in software
        /// once it has its handle, which avoids drawing faults of such cards' drivers.
        /// </summary>
        public static void InitializeSettings(Window window)
        {
            if ((RenderCapability.Tier >> 16) > 0)
            {
                return;
            }

            window.SourceInitialized += (sender, e) =>
            {
                if (PresentationSource.FromVisual(window) is HwndSource source)
                {
                    source.CompositionTarget.RenderMode = RenderMode.SoftwareOnly;
                }
            };
        }
    }
}
