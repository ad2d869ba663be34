/*
 * Fills a form from one service case, with a combo box item per LoadSource value that carries the
 * value in its Tag. OK puts the form values on a new ServiceCase built from the one shown. It then
 * passes the shown case and the new one to CS.Controller and closes only if that succeeds.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.Data.Load;
using IXRARIX.UI.Dialogs;

namespace IXRARIX.ConcreteSection.Dialogs.LC
{
    /// <summary>
    /// Edits one service case: its name, the load source that places it in the code combinations,
    /// and whether the codes use it. OK hands the edited copy to the controller.
    /// </summary>
    public class ServiceCaseDialog : Window
    {
        private readonly ServiceCase mCase;
        private readonly TextBox mName;
        private readonly ComboBox mSource;
        private readonly CheckBox mInCodes;

        public ServiceCaseDialog(ServiceCase serviceCase, Window owner)
        {
            mCase = serviceCase;
            Owner = owner;
            Title = "Service Case";
            SizeToContent = SizeToContent.WidthAndHeight;
            ResizeMode = ResizeMode.NoResize;
            WindowStartupLocation = owner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen;
            ShowInTaskbar = false;

            mName = new TextBox { Text = serviceCase.Name, MinWidth = 220, Margin = new Thickness(0, 2, 0, 6) };
            mSource = new ComboBox { Margin = new Thickness(0, 2, 0, 6) };
            // Each item's Tag keeps the enum value, and the text comes from LoadSourceNameLong, so
            // OnOK never parses display text.
            foreach (LoadSource source in Enum.GetValues(typeof(LoadSource)))
                mSource.Items.Add(new ComboBoxItem { Content = LoadUtilities.LoadSourceNameLong(source), Tag = source });
            // The preselected item is matched by Tag against the case's current source.
            mSource.SelectedItem = mSource.Items.Cast<ComboBoxItem>().FirstOrDefault(i => (LoadSource)i.Tag == serviceCase.LoadSource);
            mInCodes = new CheckBox { Content = "Include in building code combinations", IsChecked = serviceCase.IncludeInBuildingCodes, Margin = new Thickness(0, 2, 0, 6) };

            var panel = new StackPanel { Margin = new Thickness(12) };
            panel.Children.Add(new TextBlock { Text = "Name" });
            panel.Children.Add(mName);
            panel.Children.Add(new TextBlock { Text = "Load source" });
            panel.Children.Add(mSource);
            panel.Children.Add(mInCodes);
            panel.Children.Add(DialogButtons.OkCancel(OnOK));
            Content = panel;
        }

        private void OnOK()
        {
            // A blank name is refused here before the controller sees anything.
            if (string.IsNullOrWhiteSpace(mName.Text))
            {
                MessageBox.Show(this, "Please enter a name for the service case.", Title);
                return;
            }
            // The edits go onto a new object rather than onto mCase, so cancelling or a refused
            // change leaves the shown case as it was.
            var template = new ServiceCase(mCase)
            {
                Name = mName.Text.Trim(),
                LoadSource = (LoadSource)((ComboBoxItem)mSource.SelectedItem).Tag,
                IncludeInBuildingCodes = mInCodes.IsChecked == true,
            };
            // A refusal leaves DialogResult unset, so the dialog stays open with the user's input.
            if (CS.Controller.ModifyServiceCase(mCase, template))
                DialogResult = true;
        }
    }
}
