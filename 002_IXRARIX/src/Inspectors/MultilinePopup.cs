using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace Inspectors
{
    /// <summary>
    /// A text box for several lines of text that opens over a control at once; when it closes
    /// (a click outside it) the closed handler reads Text.
    /// </summary>
    public class MultilinePopup
    {
        private readonly Popup mPopup;
        private readonly TextBox mText;

        public MultilinePopup(UIElement placementTarget, Size size, string text, EventHandler closed)
        {
            mText = new TextBox
            {
                Text = text ?? string.Empty,
                AcceptsReturn = true,
                TextWrapping = TextWrapping.Wrap,
                VerticalScrollBarVisibility = ScrollBarVisibility.Auto,
                MinWidth = size.Width,
                MinHeight = size.Height,
                MaxWidth = Math.Max(size.Width, 400)
            };
            mPopup = new Popup
            {
                Child = mText,
                PlacementTarget = placementTarget,
                Placement = PlacementMode.Center,
                StaysOpen = false
            };
            mPopup.Closed += closed;
            mPopup.Opened += (s, e) => mText.Focus();
            mPopup.IsOpen = true;
        }

        public string Text => mText.Text;
    }
}
