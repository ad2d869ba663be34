using System;
using System.Drawing.Printing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// The printers of the machine and the page setup the program prints with. The page setup
    /// dialog edits a copy; UpdatePrinterSettings makes the copy the one in use.
    /// </summary>
    public static class Printers
    {
        #region Fields
        private static PageSettings sPageSettings;
        private static PageSettings sPendingPageSettings;
        #endregion

        #region Properties
        /// <summary>
        /// True when at least one printer is installed. Where the machine has no printing system
        /// at all (it cannot list printers), there are none.
        /// </summary>
        public static bool HavePrinters
        {
            get
            {
                try
                {
                    return InstalledPrinterCount() > 0;
                }
                catch (Exception)
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// The page setup in use: the default printer's until the user changes it.
        /// </summary>
        public static PageSettings PageSettings
        {
            get
            {
                if (sPageSettings == null)
                {
                    sPageSettings = new PageSettings(new PrinterSettings());
                }
                return sPageSettings;
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Kept apart so that reading HavePrinters loads the printing assembly only here, where a
        /// failure is caught.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static int InstalledPrinterCount()
        {
            return PrinterSettings.InstalledPrinters.Count;
        }

        /// <summary>
        /// Shows the page setup dialog (paper, orientation, margins, printer) on a copy of the page
        /// setup in use.
        /// </summary>
        public static DialogResult ShowPageSetupDialog()
        {
            sPendingPageSettings = (PageSettings)PageSettings.Clone();
            using (var dialog = new PageSetupDialog())
            {
                dialog.PageSettings = sPendingPageSettings;
                dialog.PrinterSettings = sPendingPageSettings.PrinterSettings;
                dialog.AllowPrinter = true;
                dialog.EnableMetric = true;
                return dialog.ShowDialog();
            }
        }

        /// <summary>
        /// Takes the page setup last accepted in ShowPageSetupDialog into use.
        /// </summary>
        public static void UpdatePrinterSettings()
        {
            if (sPendingPageSettings != null)
            {
                sPageSettings = sPendingPageSettings;
                sPendingPageSettings = null;
            }
        }
        #endregion
    }
}
