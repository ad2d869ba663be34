/*
 * Collects a beta-test report and validates its area, report type and message text in that order,
 * then copies them into the read-only properties and closes with a true dialog result so the
 * caller can read them. In both lists, index 0 counts as no choice. A separate text handler keeps
 * a character counter for the message.
 */
using System.Windows;
using System.Windows.Controls;

using System.Windows.Media;
using IXRARIX.Core.Utility;

namespace IXRARIX.UI.Dialogs
{
	/// <summary>
	/// Interaction logic for BetaTestFeedbackForm.xaml
	/// </summary>
	public partial class BetaTestFeedbackForm : Window
	{
		public BetaTestFeedbackForm(bool canSaveProject)
		{
			this.InitializeComponent();
			// The project-file checkbox can only be ticked when the caller says the project can be
			// saved.
			this.mSendProjectFile.IsEnabled = canSaveProject;
		}

		public string Message
		{ get; private set; }

		public int Area
		{ get; private set; }

		public int ReportType
		{ get; private set; }

		public bool SendProjectFile
		{ get; private set; }

		public bool SendGraphic
		{ get; private set; }

		private void Submit_Click(object sender, RoutedEventArgs e)
		{
			// Clears any earlier error first, so that only the first failing check is shown.
			this.mError.Visibility = Visibility.Hidden;
			if (this.mAreaOption.SelectedIndex == 0)
			{
				Error("The area this issue involves is not valid.");
			}
			else if (this.mTypeOption.SelectedIndex == 0)
			{
				Error("The type of report is not valid.");
			}
			else if (this.mCustomerMessage.Text.Length < 15)
			{
				// Any text under 15 characters is rejected, including text made only of spaces.
				Error("Please provide a message.");
			}
			else
			{
				// Subtracting one drops the placeholder at index 0, so the third entry (index 2)
				// becomes Area 1.
				this.Area = (this.mAreaOption.SelectedIndex - 1);
				Debugging.CheckCondition(this.Area <= 9);
				this.ReportType = (this.mTypeOption.SelectedIndex - 1);
				Debugging.CheckCondition(this.ReportType <= 4);
				this.Message = this.mCustomerMessage.Text;
				// Area 3 sends the graphic whatever the checkbox says; an unset checkbox (null)
				// counts as unticked.
				this.SendGraphic = (this.mSendGraphics.IsChecked == true || this.Area == 3);
				this.SendProjectFile = (this.mSendProjectFile.IsChecked == true);
				this.DialogResult = true;
				this.Close();
			}
		}

		private void Error(string msg)
		{
			this.mError.Content = msg;
			this.mError.Visibility = Visibility.Visible;
		}

		private void OnTextChange(object sender, TextChangedEventArgs e)
		{
			// The counter stays hidden up to 50 characters. For example, 240 characters leaves 16,
			// which is under 25, so the count turns red.
			int numCharsLeft = 256 - this.mCustomerMessage.Text.Length;
			if (this.mCustomerMessage.Text.Length <= 50)
			{
				this.mCharactersRemaining.Visibility = Visibility.Hidden;
				return;
			}

			this.mCharactersRemaining.Content = string.Format("{0} / 256 characters", this.mCustomerMessage.Text.Length);
			this.mCharactersRemaining.Visibility = Visibility.Visible;

			if (numCharsLeft < 25)
			{
				this.mCharactersRemaining.Foreground = new SolidColorBrush(Colors.Red);
			}
			else
			{
				this.mCharactersRemaining.Foreground = new SolidColorBrush(Colors.Gray);
			}
		}
	}
}
