/*
 * Builds a name box and one factor box per service case, each paired with its case in mFactors. OK
 * turns the boxes into one list of (name, case, factor) tuples in that same order and passes it to
 * CS.Controller. The window closes only when the controller accepts. A blank name or a factor that
 * does not parse stops OK with a message, and nothing is sent.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.UI.Dialogs;

namespace IXRARIX.ConcreteSection.Dialogs.LC
{
    /// <summary>
    /// Makes one custom combination: its name and a factor for each service case. OK hands them to
    /// the controller as one combination; the load manager drops the zero factors and refuses a
    /// name in use, and the controller shows its message.
    /// </summary>
    public class AddCombinationDialog : Window
    {
        private readonly TextBox mName;
        /// <summary>
        /// The pairs keep the order of serviceCases, and OnOK reads the boxes back in that order to
        /// build the combination.
        /// </summary>
        private readonly List<Tuple<ServiceCase, TextBox>> mFactors = new List<Tuple<ServiceCase, TextBox>>();

        public AddCombinationDialog(IEnumerable<ServiceCase> serviceCases, string name, Window owner)
        {
            Owner = owner;
            Title = "Custom Combination";
            SizeToContent = SizeToContent.WidthAndHeight;
            ResizeMode = ResizeMode.NoResize;
            WindowStartupLocation = owner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen;
            ShowInTaskbar = false;

            mName = new TextBox { Text = name, MinWidth = 220, Margin = new Thickness(0, 2, 0, 6) };
            var factors = new Grid { Margin = new Thickness(0, 2, 0, 6) };
            factors.ColumnDefinitions.Add(new ColumnDefinition { Width = GridLength.Auto });
            factors.ColumnDefinitions.Add(new ColumnDefinition { Width = new GridLength(80) });
            foreach (ServiceCase serviceCase in serviceCases)
            {
                // Every box starts at "0", so a case the user never touches still parses.
                var factor = new TextBox { Text = "0", Margin = new Thickness(0, 1, 0, 1) };
                var label = new TextBlock { Text = serviceCase.Name, Margin = new Thickness(0, 1, 8, 1), VerticalAlignment = VerticalAlignment.Center };
                GridRows.Add(factors, label, factor);
                mFactors.Add(Tuple.Create(serviceCase, factor));
            }

            var panel = new StackPanel { Margin = new Thickness(12) };
            panel.Children.Add(new TextBlock { Text = "Name" });
            panel.Children.Add(mName);
            panel.Children.Add(new TextBlock { Text = "Factors" });
            panel.Children.Add(factors);
            panel.Children.Add(DialogButtons.OkCancel(OnOK));
            Content = panel;
        }

        private void OnOK()
        {
            // A name of only spaces counts as blank, so the check runs on the raw text before it
            // is trimmed.
            if (string.IsNullOrWhiteSpace(mName.Text))
            {
                MessageBox.Show(this, "Please enter a name for the combination.", Title);
                return;
            }
            var combination = new List<Tuple<string, ServiceCase, double>>();
            foreach (var pair in mFactors)
            {
                // Parses in the current culture with NumberStyles.Float: "1.5" and "1e-1" pass,
                // but "1,000" fails because thousands separators are not allowed, and in a
                // comma-decimal culture "1,5" reads as 1.5.
                if (!double.TryParse(pair.Item2.Text, NumberStyles.Float, CultureInfo.CurrentCulture, out double factor))
                {
                    // The first bad box ends OK, so an earlier valid factor is never sent on its
                    // own.
                    MessageBox.Show(this, string.Format("'{0}' is not a factor for {1}.", pair.Item2.Text, pair.Item1.Name), Title);
                    return;
                }
                // Each tuple repeats the trimmed name, so "  C1 " is sent as "C1".
                combination.Add(Tuple.Create(mName.Text.Trim(), pair.Item1, factor));
            }
            // With no service cases the list is empty and nothing is sent. A refused combination
            // leaves DialogResult unset, so the dialog stays open for another try.
            if (combination.Count > 0 && CS.Controller.AddCustomCombinations(new List<List<Tuple<string, ServiceCase, double>>> { combination }))
                DialogResult = true;
        }
    }
}
