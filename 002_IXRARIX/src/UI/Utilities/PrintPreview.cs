using System;
using System.Printing;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// A view laid over the main window that shows a picture of the active view on a page of the
    /// page setup in use (paper, orientation, margins), with Print and Close.
    /// </summary>
    public class PrintPreview : UserControl
    {
        #region Fields
        /// <summary>
        /// Device independent units per hundredth of an inch.
        /// </summary>
        private const double cUnitsPerHundredth = 0.96;

        private readonly Border mPage;
        private readonly Image mImage;
        private BitmapSource mBitmap;
        #endregion

        #region Constructors
        public PrintPreview()
        {
            var print = new Button { Content = "Print...", Width = 90, Margin = new Thickness(4) };
            print.Click += (s, e) =>
            {
                if (Print())
                {
                    Close();
                }
            };
            var close = new Button { Content = "Close Preview", Width = 110, Margin = new Thickness(4) };
            close.Click += (s, e) => Close();

            var bar = new StackPanel { Orientation = Orientation.Horizontal, Background = SystemColors.ControlBrush };
            bar.Children.Add(print);
            bar.Children.Add(close);
            DockPanel.SetDock(bar, Dock.Top);

            mImage = new Image { Stretch = Stretch.Uniform };
            mPage = new Border
            {
                Background = Brushes.White,
                BorderBrush = Brushes.Black,
                BorderThickness = new Thickness(1),
                Margin = new Thickness(20),
                Child = mImage
            };
            var viewBox = new Viewbox { Child = mPage, Stretch = Stretch.Uniform };

            var dock = new DockPanel { Background = Brushes.Gray };
            dock.Children.Add(bar);
            dock.Children.Add(viewBox);
            Content = dock;
        }
        #endregion

        #region Methods
        /// <summary>
        /// Shows the picture on the page; with justPrint it goes to the printer at once instead.
        /// </summary>
        public void ShowPreview(RenderTargetBitmap bmp, bool justPrint)
        {
            mBitmap = bmp;
            if (justPrint)
            {
                Print();
                return;
            }

            var page = PageSize();
            var margins = Printers.PageSettings.Margins;
            mPage.Width = page.Width;
            mPage.Height = page.Height;
            mPage.Padding = new Thickness(margins.Left * cUnitsPerHundredth, margins.Top * cUnitsPerHundredth,
                                          margins.Right * cUnitsPerHundredth, margins.Bottom * cUnitsPerHundredth);
            mImage.Source = bmp;
        }

        private void Close()
        {
            mImage.Source = null;
            mBitmap = null;
            Visibility = Visibility.Collapsed;
        }

        /// <summary>
        /// The paper of the page setup, turned for landscape, in device independent units.
        /// </summary>
        private static Size PageSize()
        {
            var settings = Printers.PageSettings;
            double width = settings.PaperSize.Width * cUnitsPerHundredth;
            double height = settings.PaperSize.Height * cUnitsPerHundredth;
            return settings.Landscape ? new Size(height, width) : new Size(width, height);
        }

        /// <summary>
        /// Asks for the printer and prints the picture as large as the page's margins allow.
        /// </summary>
        /// <returns>True when it was printed.</returns>
        private bool Print()
        {
            if (mBitmap == null)
            {
                return false;
            }

            var settings = Printers.PageSettings;
            var dialog = new PrintDialog();
            dialog.PrintTicket.PageOrientation = settings.Landscape ? PageOrientation.Landscape : PageOrientation.Portrait;
            if (dialog.ShowDialog() != true)
            {
                return false;
            }

            var margins = settings.Margins;
            var page = new Size(dialog.PrintableAreaWidth, dialog.PrintableAreaHeight);
            var image = new Image
            {
                Source = mBitmap,
                Stretch = Stretch.Uniform,
                Margin = new Thickness(margins.Left * cUnitsPerHundredth, margins.Top * cUnitsPerHundredth,
                                       margins.Right * cUnitsPerHundredth, margins.Bottom * cUnitsPerHundredth)
            };
            image.Measure(page);
            image.Arrange(new Rect(page));
            dialog.PrintVisual(image, "Print Preview");
            return true;
        }
        #endregion
    }
}
