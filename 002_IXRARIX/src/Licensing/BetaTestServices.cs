/*
 * Runs the beta-test flow for the application against a web portal. Startup stores the build
 * number, expiry date, licensee identity and a project-path callback in static fields, and must
 * run before ShowBetaTestUI, which otherwise returns at once. ShowBetaTestUI makes sure an
 * engineer name and email are known, validates the build with the portal, shows a welcome dialog
 * and then a reminder window. Feedback goes through SubmitBetaTestFeedback, which posts a report
 * and, once the portal returns a reply number, uploads a screenshot and the project file through
 * WriteReceipt. Each request carries a hash token made by BuildToken.
 */
using IXRARIX.Core.Utility;
using System;
using System.Collections.Specialized;
using System.Drawing;
using System.IO;
using System.Net;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using IXRARIX.UI.Dialogs;
using IXRARIX.UI.Utilities;

namespace IXRARIX.Licensing
{
    static class BetaTestServices
    {
        static string userEngineer, userEmail;
        /// <summary>
        /// Startup fills betaUserBool from the licence ID, so it holds an ID rather than a flag;
        /// buildNumber starts at -1 so that ShowBetaTestUI does nothing until Startup stores a
        /// build number of zero or more.
        /// </summary>
        static int betaUserBool, buildNumber = -1;
        static DateTime betaExpires;
        static Core.Licensing.IXRARIXProduct product;
        static bool useBetaWebPortal;
        /// <summary>
        /// The portal address comes from the IXRARIX_BETA_PORTAL environment variable and falls
        /// back to the loopback address when that is unset.
        /// </summary>
        static string baseURL = Environment.GetEnvironmentVariable ("IXRARIX_BETA_PORTAL") ?? @"http://127.0.0.1";
        /// <summary>
        /// May be null; ShowBetaTestUI then tells the reminder window that no project can be
        /// attached, and WriteReceipt skips the project upload.
        /// </summary>
        static Func<string> getProjectFilePath;

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static void Startup (int betaBuild, DateTime betaExpires, bool useBetaWebPortal, Func<string> getProjectFilePath)
        {
            buildNumber = betaBuild;
            BetaTestServices.betaExpires = betaExpires;
            product = Core.Licensing.Product.Information.P;

            BetaTestServices.useBetaWebPortal = useBetaWebPortal;

            userEmail = IXRARIX.Core.Licensing.LicenseeInformation.Email;
            userEngineer = Core.Licensing.LicenseeInformation.Engineer;
            // Goes through the write-only setter, which only assigns betaUserBool.
            BetaUserBool = Core.Licensing.LicenseeInformation.LicenseID;

            BetaTestServices.getProjectFilePath = getProjectFilePath;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static void ShowBetaTestUI (Window owner)
        {
            // Doing nothing here leaves non-beta builds, or runs with the portal turned off,
            // untouched.
            if (buildNumber < 0 || !useBetaWebPortal)
                return;

            // Short-circuit order matters: the portal is only contacted once a name and email
            // exist, and a cancelled dialog or a failed check ends the process.
            if (!ShowBetaTestUserDialog () || !ValidateBetaBuild ()) {
                Environment.Exit (0);
                return;
            }

            StringBuilder s = new StringBuilder ();
            s.Append (baseURL + @"/index.php?action=get_reply_number&link=1");
            s.AppendFormat (@"&pc={0}", WebUtility.UrlEncode (userEngineer));
            // Unlike the engineer name, the email is appended without URL encoding.
            s.AppendFormat (@"&em={0}", userEmail);
            s.AppendFormat (@"&pr={0}", (int)Core.Licensing.Product.Information.P);
            s.AppendFormat (@"&lbuild={0}", buildNumber);
            // This token hashes the product number, while ValidateBetaBuild hashes the licence ID,
            // so the two requests carry different tokens for the same user.
            s.AppendFormat (@"&validate1={0}", BuildToken (userEngineer, userEmail, (int)Core.Licensing.Product.Information.P));
            bool? result = new BetaTestWelcomeDialog(s.ToString(), betaExpires){Owner = owner}.ShowDialog();

            // ShowDialog returns a nullable bool, so both false and null count as a refusal and
            // end the process.
            if (result != true) {
                MessageBox.Show ("This version of " + Core.Licensing.Product.Information.Name + " has expired. Please email sam.carter@vendor.example to request a newer beta version.", Core.Licensing.Product.Information.Name, MessageBoxButton.OK, MessageBoxImage.Hand);
                Environment.Exit (0);
                return;
            }

            // The reminder window gets SubmitBetaTestFeedback as its callback, so feedback sent
            // from that window uses the static state set above.
            BetaTestReminderWindow reminder = new BetaTestReminderWindow (owner, getProjectFilePath != null, new Func<int, int, string, bool, bool, bool> (SubmitBetaTestFeedback));
            reminder.Show ();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static bool ShowBetaTestUserDialog ()
        {
            SimpleRegistry regKey = new SimpleRegistry (@"Software\IXRARIX\Matrix", SimpleRegistry.Base.HKCU);
            // The stored fields win over the registry; the registry values under HKCU are only
            // read for a field that is still null.
            string eng = userEngineer ?? regKey.GetString (@"MatrixUserName");
            string email = userEmail ?? regKey.GetString (@"MatrixUserEmail");

            // When both values are present, no dialog is shown, even if the values came from the
            // registry and not from the licence.
            if (!string.IsNullOrEmpty (eng) && !string.IsNullOrEmpty (email))
                return true;

            // if first time OR user has requested to change their information, pop-up dialog
            BetaTestUserDialog user = new BetaTestUserDialog (IXRARIX.Core.Licensing.Product.Information.P, eng, email);

            var result = user.ShowDialog ();
            if (result != true)
                return false;

            // save the new entry for future sessions
            regKey.SetString (@"MatrixUserName", user.Engineer);
            // The email is lower-cased both in the registry and in the field, so later tokens hash
            // the same text on every run.
            regKey.SetString (@"MatrixUserEmail", user.Email.ToLower ());
            Engineer = user.Engineer;
            Email = user.Email.ToLower ();
            return true;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static bool ValidateBetaBuild ()
        {
            // This default message is shown when the portal replies with an empty body; any other
            // non-Success body replaces it.
            string error = @"Sorry, this version of " + Core.Licensing.Product.Information.Name + @" is expired. Please send Sam Carter an email to request a newer one.";

            try
            {
                String url = baseURL + @"/PostBetaTestReport.ashx";
                NameValueCollection nvc = new NameValueCollection ();
                nvc.Add ("pc", userEngineer);
                nvc.Add ("em", userEmail);
                nvc.Add ("ub", betaUserBool.ToString ());
                nvc.Add ("pr", $"{(int)IXRARIX.Core.Licensing.Product.Information.P}");
                string v = BuildToken (userEngineer, userEmail, betaUserBool);
                nvc.Add ("validate", v);

                using (var client = new System.Net.WebClient ())
                {
                    var response = client.UploadValues (url, "POST", nvc);
                    string result = Encoding.UTF8.GetString (response);
                    // Only the exact body "Success" passes; a trailing newline or different case
                    // fails the check.
                    if (result == @"Success")
                        return true;
                    if (!string.IsNullOrEmpty (result))
                        error = result;
                }

            }
            catch (Exception e)
            {
                // Network or HTTP failures keep the default text and append the exception message
                // below it.
                error += "\n\n" + e.Message;
            }
           
            MessageBox.Show (error, IXRARIX.Core.Licensing.Product.Information.Name, MessageBoxButton.OK, MessageBoxImage.Hand);

       return false;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static string BuildToken (string s1, string email, int id)
        {
            return StringHelpers.MD5Hash (string.Format ("{0}:{1}:{2}", s1, email, id));
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        internal static bool SubmitBetaTestFeedback (int featureArea, int reportType, string customerMessage, bool sendProject, bool sendGraphics)
        {
            int num = 0;
            bool flag = false;
            try
            {
                string url = baseURL + "/index.php?action=submit_feedback";
                NameValueCollection value = new NameValueCollection {
					{
						"em",
						userEmail
					},
					{
						"pr",
						$"{(int)IXRARIX.Core.Licensing.Product.Information.P}"
					},
					{
						"build",
						$"{buildNumber}"
					},
					{
						"fa",
						$"{featureArea}"
					},
					{
						"rt",
						$"{reportType}"
					},
					{
						"msg",
						customerMessage
					},
					{
						"validate",
						BuildToken (customerMessage, userEmail, (int)IXRARIX.Core.Licensing.Product.Information.P)
					}
				};
                using (WebClient webClient = new WebClient ())
                {
                    byte[] bytes = webClient.UploadValues (url, "POST", value);
                    // The body is parsed as a number, and a value above zero is taken as the reply
                    // number the attachments must refer to.
                    num = StringHelpers.atoi (Encoding.UTF8.GetString (bytes));

                    if (num > 0)
                    {
                        // Attachments are uploaded before the method reports success, so an
                        // exception during upload falls into the empty catch and makes the result
                        // false.
                        WriteReceipt (num, sendProject, sendGraphics);

                        flag = true;
                    }
                }
            }
            catch { }
            return flag;
        }

        private static string Engineer { set { userEngineer = value; } }
        private static string Email { set { userEmail = value; } }
        private static int BetaUserBool { set { betaUserBool = value; } }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static void WriteReceipt (int v, bool sendProject, bool sendGraphics)
        {
            WebClient client = null;
            try {
                string url = baseURL + "/index.php?action=upload_file";
                client = new WebClient ();

                NameValueCollection nvc = new NameValueCollection ();
                nvc.Add ("reply", v.ToString ());
                // The upload token depends only on the reply number, with two fixed strings in the
                // other slots, so the portal can check it from the reply number alone.
                nvc.Add ("validate", BuildToken ("SALT_PLACEHOLDER_1", "SALT_PLACEHOLDER_2", v));
                // Setting QueryString makes each UploadFile call below carry the reply number and
                // token in its URL.
                client.QueryString = nvc;

                if (sendGraphics) {
                    string g = GetGraphicsFile ();
                    if (g != null && File.Exists (g)) {
                        byte[] gr = client.UploadFile (url, g);
                        string grs = Encoding.UTF8.GetString (gr);
                        // A failed upload only shows the portal's reply; the project upload still
                        // runs afterwards.
                        if (grs != @"Success")
                            MessageBox.Show (grs);
                    }
                }

                if (sendProject) {
                    // The callback is called only at this point, so it returns whatever project
                    // path is current when feedback is sent.
                    string f = getProjectFilePath?.Invoke ();
                    if (f != null && File.Exists (f)) {
                        byte[] res = client.UploadFile (url, f);
                        string s = Encoding.UTF8.GetString (res);
                        if (s != @"Success")
                            MessageBox.Show (s);
                    }
                }
            }
            finally {
                // The client is created inside the try, so it can still be null here if the block
                // fails before or during construction.
                if (client != null)
                    client.Dispose ();
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static string GetGraphicsFile ()
        {
            try {
                var window = Application.Current.MainWindow as Window;
                Rect bounds = VisualTreeHelper.GetDescendantBounds(window);
                // At 96 DPI one device-independent unit maps to one pixel; the bounds are
                // truncated to whole pixels, so a width of 800.6 becomes 800.
                RenderTargetBitmap rtb = new RenderTargetBitmap ((int)bounds.Width, (int)bounds.Height, 96d, 96d, PixelFormats.Pbgra32);
                DrawingVisual dv = new DrawingVisual ();
                using (DrawingContext dc = dv.RenderOpen ()) {
                    VisualBrush vb = new VisualBrush (window);
                    // Drawing the window through a VisualBrush into a rectangle that starts at the
                    // origin moves content with offset bounds into the bitmap's frame.
                    dc.DrawRectangle (vb, null, new Rect (new System.Windows.Point (), bounds.Size));
                }
                rtb.Render (dv);
                var e = new PngBitmapEncoder ();
                e.Frames.Add (BitmapFrame.Create (rtb));
                string f = DataFolders.GetTempFile ("screenshot.png");
                using (Stream s = File.Create (f))
                    e.Save (s);

                return f;
            }
            catch {
                // Any failure while rendering or saving returns null, and WriteReceipt then skips
                // the screenshot upload.
                return null;
            }
        }
    }
}
