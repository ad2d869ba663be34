/*
 * Shows a web page and the beta expiry date. The Run button is enabled once the page finishes
 * loading, and clicking it closes the dialog with a true result.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;

namespace IXRARIX.UI.Dialogs
{
	/// <summary>
	/// Interaction logic for BetaTestWelcomeDialog.xaml
	/// </summary>
	public partial class BetaTestWelcomeDialog : Window
	{
		public BetaTestWelcomeDialog(string pageUrl, System.DateTime expires)
		{
			this.InitializeComponent();
			this.mPageUrl = pageUrl;
			this.mExpires.Content = "This beta version expires on " + expires.ToLongDateString() + ".";
			// The Uri constructor throws if pageUrl is not a well-formed absolute address.
			this.mBrowserHolder.Navigate(new System.Uri(pageUrl));
		}

		private void Run_Click(object sender, RoutedEventArgs e)
		{
			this.DialogResult = true;
			this.Close();
		}

		private void OnLoadCompleted(object sender, NavigationEventArgs e)
		{
			this.mRunButton.IsEnabled = true;
		}

		private string mPageUrl;
	}
}
