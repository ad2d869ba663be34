using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace Inspectors
{
    /// <summary>
    /// A window that shows one picture, such as a diagram that explains a setting. Closing it only
    /// hides it, so it can be launched again.
    /// </summary>
    public class PictureWindow : Window
    {
        public PictureWindow(string imageUri, double width, string title, Window owner)
        {
            Title = title;
            Owner = owner;
            Width = width;
            SizeToContent = SizeToContent.Height;
            ShowInTaskbar = false;
            WindowStartupLocation = owner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen;
            Content = new Image { Source = new BitmapImage(new Uri(imageUri, UriKind.RelativeOrAbsolute)), Stretch = Stretch.Uniform };
        }

        /// <summary>
        /// Shows the window, or brings it to the front when it is already shown.
        /// </summary>
        public void Launch()
        {
            Show();
            Activate();
        }

        protected override void OnClosing(CancelEventArgs e)
        {
            e.Cancel = true;
            Hide();
        }
    }
}
