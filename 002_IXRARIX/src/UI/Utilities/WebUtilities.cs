using System.Diagnostics;
using System.Windows.Input;

namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// Opens the vendor's web pages (user's guide, FAQ, training, support) in the user's browser.
    /// </summary>
    public static class WebUtilities
    {
        private const string cSite = "https://vendor.example/";

        public static void OnFAQ(object sender, ExecutedRoutedEventArgs e)
        {
            Open(cSite + "faq", e);
        }

        /// <param name="product">The product's short code; each product has its own user's guide.</param>
        public static void OnHelp(object sender, ExecutedRoutedEventArgs e, string product)
        {
            Open(cSite + "help/" + product, e);
        }

        public static void OnViewTraining(object sender, ExecutedRoutedEventArgs e, string product)
        {
            Open(cSite + "training/" + product, e);
        }

        public static void OnTechnicalSupport(object sender, ExecutedRoutedEventArgs e)
        {
            Open(cSite + "support", e);
        }

        /// <summary>
        /// The shell opens the address with the default browser.
        /// </summary>
        private static void Open(string address, ExecutedRoutedEventArgs e)
        {
            Process.Start(new ProcessStartInfo(address) { UseShellExecute = true });
            if (e != null)
            {
                e.Handled = true;
            }
        }
    }
}
