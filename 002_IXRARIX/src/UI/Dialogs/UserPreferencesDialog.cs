using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using IXRARIX.Data.Preferences;

namespace IXRARIX.UI.Dialogs
{
    /// <summary>
    /// Edits the user's preferences and the program's settings, a tab for each category. OK sets the
    /// edited values (all or, when one is refused, none), saves both files and lets the program
    /// take new colours.
    /// </summary>
    public class UserPreferencesDialog : Window
    {
        #region Fields
        private readonly UserPreferences mPrefs;
        private readonly UserPreferences mSettings;
        private readonly Action mUpdateColors;
        private readonly List<Tuple<Preference, Func<string>, string>> mEditors = new List<Tuple<Preference, Func<string>, string>>();
        #endregion

        #region Constructors
        public UserPreferencesDialog(string title, UserPreferences prefs, UserPreferences settings, Action updateColors)
        {
            mPrefs = prefs;
            mSettings = settings;
            mUpdateColors = updateColors;

            Title = title;
            Owner = Application.Current?.MainWindow;
            Width = 520;
            Height = 480;
            WindowStartupLocation = Owner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen;
            ShowInTaskbar = false;

            var tabs = new TabControl();
            foreach (var category in new[] { prefs, settings }.Where(p => p != null).SelectMany(p => p.Categories))
            {
                tabs.Items.Add(new TabItem { Header = category.Name, Content = new ScrollViewer { Content = CategoryGrid(category) } });
            }

            var buttons = DialogButtons.OkCancel(OnOK);
            var dock = new DockPanel { Margin = new Thickness(10) };
            DockPanel.SetDock(buttons, Dock.Bottom);
            dock.Children.Add(buttons);
            dock.Children.Add(tabs);
            Content = dock;
        }
        #endregion

        #region Properties
        /// <summary>
        /// True once OK has set a value.
        /// </summary>
        public bool HasChanged { get; private set; }
        #endregion

        #region Methods
        private Grid CategoryGrid(IPreferenceCategory category)
        {
            var grid = new Grid { Margin = new Thickness(6) };
            grid.ColumnDefinitions.Add(new ColumnDefinition { Width = new GridLength(200) });
            grid.ColumnDefinitions.Add(new ColumnDefinition());
            foreach (var preference in category.Preferences)
            {
                var name = new TextBlock { Text = preference.Name, ToolTip = preference.Description, VerticalAlignment = VerticalAlignment.Center, Margin = new Thickness(0, 2, 8, 2) };
                var editor = Editor(preference);
                editor.Margin = new Thickness(0, 2, 0, 2);
                GridRows.Add(grid, name, editor);
            }
            return grid;
        }

        /// <summary>
        /// Yes and No for a yes/no preference, typed text for the others.
        /// </summary>
        private FrameworkElement Editor(Preference preference)
        {
            var shown = PreferenceEditor.DisplayText(preference);
            if (preference is BoolPreference && (shown == "Yes" || shown == "No"))
            {
                var combo = new ComboBox { ItemsSource = new[] { "Yes", "No" }, SelectedItem = shown };
                mEditors.Add(Tuple.Create(preference, (Func<string>)(() => (string)combo.SelectedItem), shown));
                return combo;
            }

            var box = new TextBox { Text = shown, ToolTip = preference.Description };
            mEditors.Add(Tuple.Create(preference, (Func<string>)(() => box.Text), shown));
            return box;
        }

        private void OnOK()
        {
            var edits = mEditors.Where(e => e.Item2() != e.Item3)
                                .Select(e => new KeyValuePair<Preference, string>(e.Item1, e.Item2()))
                                .ToList();
            var error = PreferenceEditor.ApplyAll(edits);
            if (error != null)
            {
                MessageBox.Show(this, error, Title, MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }

            if (edits.Count > 0)
            {
                HasChanged = true;
                mPrefs?.Save();
                mSettings?.Save();
                mUpdateColors?.Invoke();
            }
            DialogResult = true;
        }
        #endregion
    }
}
