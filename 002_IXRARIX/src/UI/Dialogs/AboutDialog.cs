using System;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using IXRARIX.Core.Licensing;

namespace IXRARIX.UI.Dialogs
{
    /// <summary>
    /// The product's name, version, build, copyright, the licence it runs under and the system it
    /// runs on.
    /// </summary>
    public class AboutDialog : Window
    {
        public AboutDialog()
        {
            var product = Product.Information;
            Title = "About " + product?.Name;
            Owner = Application.Current?.MainWindow;
            SizeToContent = SizeToContent.WidthAndHeight;
            ResizeMode = ResizeMode.NoResize;
            WindowStartupLocation = Owner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen;
            ShowInTaskbar = false;

            var panel = new StackPanel { Margin = new Thickness(16), MinWidth = 320 };
            panel.Children.Add(new TextBlock { Text = product?.Name, FontSize = 18, FontWeight = FontWeights.Bold });
            if (product != null)
            {
                AddLine(panel, "Version", string.Format("{0} (build {1}, {2:d})", product.MajorVersion, product.ProductBuild, product.BuildDate));
            }
            AddLine(panel, "Copyright", string.Format("\u00a9 {0} IXRARIX. All rights reserved.", (product?.BuildDate ?? DateTime.Today).Year));

            panel.Children.Add(new Separator { Margin = new Thickness(0, 8, 0, 8) });
            AddLine(panel, "License", LicenseeInformation.LicenseText(LicenseeInformation.License));
            if (LicenseeInformation.License != LicenseType.None)
            {
                AddLine(panel, "Level", LicenseeInformation.Level.ToString());
                AddLine(panel, "Licensed to", string.Join(", ", LicenseeInformation.Engineer, LicenseeInformation.Company));
            }

            panel.Children.Add(new Separator { Margin = new Thickness(0, 8, 0, 8) });
            AddLine(panel, "System", RuntimeInformation.OSDescription + (Environment.Is64BitProcess ? " (64-bit)" : " (32-bit)"));
            AddLine(panel, "Runtime", RuntimeInformation.FrameworkDescription);

            var ok = new Button { Content = "OK", Width = 80, IsDefault = true, IsCancel = true, HorizontalAlignment = HorizontalAlignment.Right, Margin = new Thickness(0, 12, 0, 0) };
            panel.Children.Add(ok);
            Content = panel;
        }

        private static void AddLine(Panel panel, string label, string text)
        {
            var line = new TextBlock { Margin = new Thickness(0, 2, 0, 2), TextWrapping = TextWrapping.Wrap, MaxWidth = 480 };
            line.Inlines.Add(new System.Windows.Documents.Run(label + ": ") { FontWeight = FontWeights.SemiBold });
            line.Inlines.Add(new System.Windows.Documents.Run(text));
            panel.Children.Add(line);
        }
    }
}
