/*
 * Keeps a small reminder window pinned near its owner's bottom-right corner and lets the user send
 * feedback from it. The owner's move, resize and state events hide the window while the owner is
 * minimized and reposition it otherwise. Its button hides the window, opens the feedback form
 * modally and passes the form's values to the supplied callback. A false return from the callback
 * shows a connection warning.
 */
using System;
using System.ComponentModel;
using System.Windows;

using IXRARIX.Core.Licensing;



namespace IXRARIX.UI.Dialogs
{
	/// <summary>
	/// Interaction logic for BetaTestReminderWindow.xaml
	/// </summary>
	public partial class BetaTestReminderWindow : Window
	{
		public BetaTestReminderWindow(Window owner, bool canSaveProject, Func<int, int, string, bool, bool, bool> submitFeedback)
		{
			this.InitializeComponent();

			this.mSubmitFeedback = submitFeedback;
			this.mCanSaveProject = canSaveProject;

			// Every close request is cancelled, so the window can only be hidden.
			this.Closing += this.OnClosing;
			this.Owner = owner;
			owner.LocationChanged += this.OnOwnerChanged;
			owner.StateChanged += this.OnOwnerChanged;
			owner.SizeChanged += this.OnOwnerChanged;

		}

		private void OnClosing(object sender, CancelEventArgs e)
		{
			e.Cancel = true;
		}

		private void OnLoaded(object sender, RoutedEventArgs e)
		{
			this.UpdatePosition();
		}

		/// <summary>
		/// A maximized owner shows the window again but leaves its position unchanged, so the
		/// window keeps its last place.
		/// </summary>
		private void OnOwnerChanged(object sender, EventArgs e)
		{
			if (System.Windows.WindowState.Minimized == this.Owner.WindowState)
			{
				this.Visibility = Visibility.Hidden;
			}
			else if (System.Windows.WindowState.Maximized != this.Owner.WindowState)
			{
				this.Visibility = Visibility.Visible;
				this.UpdatePosition();
			}
			else
			{
				this.Visibility = Visibility.Visible;
			}
		}

		private void UpdatePosition()
		{
			Window w = this.Owner;
			// The window's set Width and Height are used. For an owner with Left 100 and Width 800
			// and a 200-wide window, Left becomes 100+800-200-20 = 680.
			double xVal = w.Left + w.Width;
			double yVal = w.Top + w.Height;
			this.Left = xVal - this.Width - 20.0;
			this.Top = yVal - this.Height - 30.0;
		}

		private void Feedback_Click(object sender, RoutedEventArgs e)
		{
			// The window is hidden while the form is open and shown again whatever the outcome.
			this.Visibility = Visibility.Hidden;
			BetaTestFeedbackForm feedbackForm = new BetaTestFeedbackForm(this.mCanSaveProject);
			feedbackForm.Owner = this;

			bool? flag = feedbackForm.ShowDialog();
			// The callback runs only when the form was submitted; a cancelled form (false or null)
			// skips it. Arguments go in the order area, report type, message, project flag and
			// graphic flag.
			if (flag == true && !this.mSubmitFeedback(feedbackForm.Area, feedbackForm.ReportType, feedbackForm.Message, feedbackForm.SendProjectFile, feedbackForm.SendGraphic))
			{
				System.Windows.MessageBox.Show("Please check your internet connection and try again. If you are still unable to contact us, please email us at support@software-vendor.example.", Product.Information.Name, MessageBoxButton.OK, MessageBoxImage.Exclamation);
			}
			this.Visibility = Visibility.Visible;
		}

		private bool mCanSaveProject;

		/// <summary>
		/// Receives the form's values and returns whether sending worked.
		/// </summary>
		private Func<int, int, string, bool, bool, bool> mSubmitFeedback;
	}
}
