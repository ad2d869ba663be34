using System;
using System.Windows.Media;

namespace IXRARIX.UI.Controls
{
    /// <summary>
    /// The brush a colour contour bar now draws with, for the visuals coloured by it.
    /// </summary>
    public class LinearGradientBrushChangedEventArgs : EventArgs
    {
        public LinearGradientBrushChangedEventArgs(LinearGradientBrush newGradientBrush)
        {
            NewGradientBrush = newGradientBrush;
        }

        public LinearGradientBrush NewGradientBrush { get; }
    }
}
