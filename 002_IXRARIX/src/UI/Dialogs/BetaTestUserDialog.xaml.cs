/*
 * Collects an engineer's name and email in a dialog, accepting them only when the name is
 * non-empty and the email parses as a mail address. Accepted values are copied to Engineer and
 * Email, and the dialog closes with a true result; otherwise a message explains the problem and
 * the dialog stays open.
 */
using System;
using System.Net.Mail;
using System.Windows;

namespace IXRARIX.UI.Dialogs
{
    public partial class BetaTestUserDialog
    {
        public string Engineer { get; private set; }
        public string Email { get; private set; }

        public BetaTestUserDialog()
        {
            InitializeComponent();
        }

        public BetaTestUserDialog(IXRARIX.Core.Licensing.IXRARIXProduct product, string engineer, string email) : this()
        {
            // Null arguments show as empty boxes.
            mName.Text = engineer ?? "";
            mEmail.Text = email ?? "";
        }

        private void OnSubmitClicked(object sender, RoutedEventArgs e)
        {
            if (string.IsNullOrEmpty(mName.Text))
            {
                MessageBox.Show("Please enter your name.");
                return;
            }

            if (EmailIsValid(mEmail.Text))
            {
                Engineer = mName.Text;
                Email = mEmail.Text;
                DialogResult = true;
                Close();
            }
            else
            {
                MessageBox.Show("Please enter a valid email address.");
            }
        }

        private bool EmailIsValid(string email)
        {
            if (string.IsNullOrEmpty(email))
                return false;
            try
            {
                // Construction alone is the check: a malformed address throws FormatException,
                // which is caught below.
                MailAddress address = new MailAddress(email);
            }
            catch (FormatException)
            {
                return false;
            }
            return true;
        }
    }
}
