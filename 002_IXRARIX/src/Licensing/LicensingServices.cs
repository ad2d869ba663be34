using System;
using System.Runtime.CompilerServices;
using System.Windows;
using IXRARIX.Core.Licensing;
using IXRARIX.Core.Utility;
using LicenseServer;

namespace IXRARIX.Licensing
{
    /// <summary>
    /// Takes a licence from the licence server at start, shows it, and gives it back at exit. The decisions are
    /// WPF-free; only the message boxes touch WPF.
    /// </summary>
    public static class LicensingServices
    {
        /// <summary>
        /// The exit code of a run the licence server refuses, as BetaTestServices ends a run it refuses.
        /// </summary>
        internal const int RefusedExitCode = 0;

        /// <summary>
        /// When the granted licence ends; a beta-test licence shows it in its welcome dialog.
        /// </summary>
        static DateTime sExpires;

        /// <summary>
        /// Asks for a licence for Product.Information. App.OnStartup does not check the result, so a refusal
        /// shows why and ends the process here, before the validation or normal start. A granted beta-test
        /// licence starts BetaTestServices with the build number (the last part of ProductBuild) and useBetaWebPortal;
        /// the framework has no project path to hand it, so feedback offers no project upload.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static bool CommercialStartup (bool useBetaWebPortal)
        {
            string refusal = RequestLicense ();
            if (refusal == null) {
                if (LicenseeInformation.License == LicenseType.BetaTest) {
                    string build = Product.Information.ProductBuild;
                    BetaTestServices.Startup (StringHelpers.atoi (build.Substring (build.LastIndexOf ('.') + 1)), sExpires, useBetaWebPortal, null);
                }
                return true;
            }

            ShowRefusal (refusal);
            Environment.Exit (RefusedExitCode);
            return false;
        }

        /// <summary>
        /// Asks the licence server and fills LicenseeInformation from its grant. Returns null when granted, else
        /// the message to show; a refused run is left unlicensed.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static string RequestLicense ()
        {
            Product p = Product.Information;
            LicenseReply reply = LicenseServerConnection.RequestLicense ((int)p.P, p.ProductCode, p.MajorVersion, p.ProductBuild, p.BuildDate, Environment.MachineName, Environment.UserName);

            LicenseeInformation.Engineer = reply.Granted ? reply.Engineer : null;
            LicenseeInformation.Company = reply.Granted ? reply.Company : null;
            LicenseeInformation.Email = reply.Granted ? reply.Email : null;
            LicenseeInformation.LicenseID = reply.Granted ? reply.LicenseId : 0;
            LicenseeInformation.License = reply.Granted ? (LicenseType)reply.LicenseType : LicenseType.None;
            LicenseeInformation.Level = reply.Granted ? (ProductLevel)reply.ProductLevel : ProductLevel.None;
            sExpires = reply.Granted ? reply.Expires : DateTime.MinValue;

            if (reply.Granted)
                return null;
            return "This copy of " + p.Name + " " + p.ProductBuild + " is not licensed.\n\n" + reply.Message;
        }

        /// <summary>
        /// Runs once the main window is shown. Only a beta-test licence has a start-up UI,
        /// BetaTestServices.ShowBetaTestUI.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void ShowStartupUI (Window owner)
        {
            if (LicenseeInformation.License == LicenseType.BetaTest)
                BetaTestServices.ShowBetaTestUI (owner);
        }

        /// <summary>
        /// Help > License: shows who the program is licensed to.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void ShowLicensingInformation ()
        {
            string text = Product.Information.Name + " " + Product.Information.ProductBuild
                + "\n\nLicensed to: " + LicenseeInformation.Engineer
                + "\nCompany: " + LicenseeInformation.Company
                + "\nLicense type: " + LicenseeInformation.LicenseText (LicenseeInformation.License);
            MessageBox.Show (text, Product.Information.Name, MessageBoxButton.OK, MessageBoxImage.Information);
        }

        /// <summary>
        /// Gives a granted licence back to the server at a normal exit.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void OnExit ()
        {
            if (LicenseeInformation.License == LicenseType.None)
                return;
            LicenseServerConnection.ReleaseLicense (LicenseeInformation.LicenseID);
            LicenseeInformation.License = LicenseType.None;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static void ShowRefusal (string message)
        {
            MessageBox.Show (message, Product.Information.Name, MessageBoxButton.OK, MessageBoxImage.Hand);
        }
    }
}
