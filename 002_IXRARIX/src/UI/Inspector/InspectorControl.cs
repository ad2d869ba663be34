/*
 * Shows an Inspector's rows and sends edits back to it. Setting Inspector subscribes to its
 * ItemsChanged event, which queues a single Rebuild. Rebuild throws away every expander and editor
 * and builds them again from Items, grouped by category. Each row's editor is chosen by Editor,
 * and every edit goes through Commit to Inspector.SetValue. mExpanded keeps each category's open
 * or closed state across rebuilds until another inspector is set.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;
using IXRARIX.Data;
using IXRARIX.UI.Dialogs;

namespace IXRARIX.UI.Inspector
{
    /// <summary>
    /// Draws an Inspector: its rows grouped by category, each category in an expander, a name
    /// column and an editor for each row, and the description of the row last touched at the foot.
    /// The editor follows the row: a button for a dialog row, a check box for a bool, a drop-down
    /// for an enum or a string list, a text box otherwise (with the unit after it). Edits go
    /// through the inspector, which reports typed text it can't read.
    /// </summary>
    public class InspectorControl : UserControl
    {
        #region Fields
        /// <summary>
        /// Holds one expander per category; every Rebuild empties it and fills it again.
        /// </summary>
        private readonly StackPanel mRows = new StackPanel();
        /// <summary>
        /// MinHeight keeps the foot the same height while no description has been shown yet.
        /// </summary>
        private readonly TextBlock mDescription = new TextBlock { TextWrapping = TextWrapping.Wrap, Margin = new Thickness(4), MinHeight = 34 };
        /// <summary>
        /// Keyed by category name and set only when the user opens or closes an expander, so a
        /// redraw after an edit keeps categories as the user left them.
        /// </summary>
        private readonly Dictionary<string, bool> mExpanded = new Dictionary<string, bool>();
        private Inspector mInspector;
        private double mNameWidth = 110;
        /// <summary>
        /// True from the time a rebuild is queued until it runs, so several ItemsChanged events in
        /// one edit cause one redraw.
        /// </summary>
        private bool mRebuildPending;
        #endregion

        #region Constructors
        public InspectorControl()
        {
            // The default is read only here, so changing ProgramDefaultColorTheme later leaves
            // existing controls as they are; ColorTheme itself is read at the next Rebuild.
            ColorTheme = ProgramDefaultColorTheme;
            var description = new Border { BorderBrush = Brushes.Gray, BorderThickness = new Thickness(0, 1, 0, 0), Child = mDescription };
            DockPanel.SetDock(description, Dock.Bottom);
            var dock = new DockPanel();
            // The description is added before mRows so that mRows, as the DockPanel's last child,
            // fills the space above the bottom-docked foot.
            dock.Children.Add(description);
            dock.Children.Add(mRows);
            Content = dock;
        }
        #endregion

        #region Properties
        /// <summary>
        /// The theme new inspectors take; the program sets it once at start.
        /// </summary>
        public static ETColorTheme ProgramDefaultColorTheme { get; set; }

        public ETColorTheme ColorTheme { get; set; }

        /// <summary>
        /// The width of the column of row names.
        /// </summary>
        public double NameWidth
        {
            get { return mNameWidth; }
            set
            {
                mNameWidth = value;
                // The column width is fixed when the grids are built, so the rows are built again
                // at once.
                Rebuild();
            }
        }

        public Inspector Inspector
        {
            get { return mInspector; }
            set
            {
                if (mInspector != null)
                {
                    // The old inspector's changes must no longer redraw this control.
                    mInspector.ItemsChanged -= OnItemsChanged;
                }
                mInspector = value;
                // A new inspector starts from its own CategoryStartsExpanded, not from the choices
                // made for the last one.
                mExpanded.Clear();
                if (mInspector != null)
                {
                    mInspector.ItemsChanged += OnItemsChanged;
                }
                Rebuild();
            }
        }
        #endregion

        #region Building
        /// <summary>
        /// Rows are drawn again once the edit or change that caused it is done.
        /// </summary>
        private void OnItemsChanged(object sender, EventArgs e)
        {
            if (!mRebuildPending)
            {
                mRebuildPending = true;
                // Queued at Background priority, so the rows are replaced after the current
                // handler returns rather than while an editor's own event is still running.
                Dispatcher.BeginInvoke(new Action(Rebuild), DispatcherPriority.Background);
            }
        }

        private void Rebuild()
        {
            // Cleared first, so a change raised from here on queues a new rebuild.
            mRebuildPending = false;
            mRows.Children.Clear();
            if (mInspector == null)
            {
                mDescription.Text = string.Empty;
                return;
            }

            var header = ColorTheme == ETColorTheme.GrayTheme ? new SolidColorBrush(Color.FromRgb(0xE4, 0xE4, 0xE4)) : SystemColors.ControlBrush;
            // GroupBy keeps categories in the order they first appear in Items, and rows within a
            // category in Items order.
            foreach (var category in mInspector.Items.GroupBy(i => i.Category))
            {
                var grid = new Grid { Background = Brushes.White };
                grid.ColumnDefinitions.Add(new ColumnDefinition { Width = new GridLength(mNameWidth) });
                grid.ColumnDefinitions.Add(new ColumnDefinition());
                foreach (var item in category)
                {
                    AddRow(grid, item);
                }

                var name = category.Key;
                var expander = new Expander
                {
                    Header = name,
                    Content = grid,
                    Background = header,
                    FontWeight = FontWeights.SemiBold,
                    IsExpanded = mExpanded.TryGetValue(name, out bool expanded) ? expanded : mInspector.CategoryStartsExpanded(name)
                };
                // Only the header is bold; the rows take the normal weight again.
                System.Windows.Documents.TextElement.SetFontWeight(grid, FontWeights.Normal);
                // Each handler captures its own category name, since a foreach variable is new on
                // each pass.
                expander.Expanded += (s, e) => mExpanded[name] = true;
                expander.Collapsed += (s, e) => mExpanded[name] = false;
                mRows.Children.Add(expander);
            }
        }

        private void AddRow(Grid grid, IXRARIXPropertyInfo item)
        {
            var name = new TextBlock { Text = item.DisplayName, ToolTip = item.Description, Margin = new Thickness(4, 2, 4, 2), VerticalAlignment = VerticalAlignment.Center, TextTrimming = TextTrimming.CharacterEllipsis };
            var editor = Editor(item);
            editor.Margin = new Thickness(0, 1, 2, 1);
            // Clicking the name or focusing the editor both show the row's description at the
            // foot.
            name.MouseLeftButtonDown += (s, e) => mDescription.Text = item.Description;
            editor.GotKeyboardFocus += (s, e) => mDescription.Text = item.Description;
            GridRows.Add(grid, name, editor);
        }

        private FrameworkElement Editor(IXRARIXPropertyInfo item)
        {
            // Tested before read-only, so a dialog row gets its button even when its value can't
            // be typed.
            if (item.IsDialogControl)
            {
                var button = new Button { Content = "...", Width = 24 };
                button.Click += (s, e) => mInspector.ShowDialog(item.ID);
                return WithRight(new TextBlock { Text = Convert.ToString(item.GetValue()), VerticalAlignment = VerticalAlignment.Center }, button);
            }

            if (item.IsPropertyReadOnly)
            {
                return new TextBlock { Text = ValueWithUnit(item), VerticalAlignment = VerticalAlignment.Center, TextWrapping = TextWrapping.Wrap };
            }

            if (item.PropertyType == typeof(bool))
            {
                // A raw value that isn't a bool becomes null, shown as neither checked nor
                // unchecked.
                var check = new CheckBox { IsChecked = item.GetRawValue() as bool?, Content = item.DisplayBoolean(), VerticalAlignment = VerticalAlignment.Center };
                // IsChecked == true turns a null state into false.
                check.Click += (s, e) => Commit(item, check.IsChecked == true);
                return check;
            }

            var options = item.DropDownOptions;
            if (options != null)
            {
                var raw = item.GetRawValue();
                // options maps shown text to value, and the selected key is the one whose value
                // equals the raw value. With no match, the default pair's null key selects
                // nothing. SelectedItem is set before the handler is attached, so building the box
                // writes nothing.
                var combo = new ComboBox { ItemsSource = options.Keys.ToList(), SelectedItem = options.FirstOrDefault(o => Equals(o.Value, raw)).Key };
                combo.SelectionChanged += (s, e) =>
                {
                    if (combo.SelectedItem is string key)
                    {
                        Commit(item, options[key]);
                    }
                };
                return combo;
            }

            if (item.IsStringComboBox)
            {
                var combo = new ComboBox { ItemsSource = item.StringDropDownOptions, SelectedItem = Convert.ToString(item.GetRawValue()) };
                combo.SelectionChanged += (s, e) =>
                {
                    if (combo.SelectedItem is string text)
                    {
                        Commit(item, text);
                    }
                };
                return combo;
            }

            // shown is the text last shown or written. Enter and focus loss both compare against
            // it, so pressing Enter and then leaving the box writes only once.
            var shown = Convert.ToString(item.GetValue());
            var box = new TextBox { Text = shown };
            box.KeyDown += (s, e) =>
            {
                if (e.Key == Key.Enter)
                {
                    if (box.Text != shown)
                    {
                        shown = box.Text;
                        Commit(item, box.Text);
                    }
                    if (UIObject.TreatEnterAsTab.BoolValue)
                    {
                        // Moving focus raises LostKeyboardFocus, but shown already matches, so
                        // nothing is written again.
                        box.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
                    }
                }
                else if (e.Key == Key.Escape)
                {
                    // Escape puts back the last text without writing anything.
                    box.Text = shown;
                }
            };
            box.LostKeyboardFocus += (s, e) =>
            {
                if (box.Text != shown)
                {
                    shown = box.Text;
                    Commit(item, box.Text);
                }
            };
            return item.UnitLabel != null
                ? WithRight(box, new TextBlock { Text = item.UnitLabel, Margin = new Thickness(4, 0, 2, 0), VerticalAlignment = VerticalAlignment.Center })
                : box;
        }

        private static string ValueWithUnit(IXRARIXPropertyInfo item)
        {
            var value = Convert.ToString(item.GetValue());
            // The unit is added only when both parts have text; for example "12" and "mm" give "12
            // mm", while an empty value stays empty.
            return string.IsNullOrEmpty(item.UnitLabel) || string.IsNullOrEmpty(value) ? value : value + " " + item.UnitLabel;
        }

        private static FrameworkElement WithRight(FrameworkElement main, FrameworkElement right)
        {
            // right is docked and added before main, so main, as the last child, takes the
            // remaining width.
            DockPanel.SetDock(right, Dock.Right);
            var dock = new DockPanel();
            dock.Children.Add(right);
            dock.Children.Add(main);
            return dock;
        }

        /// <summary>
        /// An edit the inspector refuses is reported and the rows show the values as they are.
        /// </summary>
        private void Commit(IXRARIXPropertyInfo item, object value)
        {
            var error = mInspector.SetValue(item, value);
            if (error != null)
            {
                MessageBox.Show(Window.GetWindow(this), error, item.DisplayName, MessageBoxButton.OK, MessageBoxImage.Warning);
                // A rebuild is queued so the editor shows the value the object still holds instead
                // of the refused text.
                OnItemsChanged(this, EventArgs.Empty);
            }
        }
        #endregion
    }
}
