using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using IXRARIX.Core.Units;
using IXRARIX.Data.Shapes.Database;
using IXRARIX.UI.Dialogs;

namespace IXRARIX.UI.Dialogs.Shapes
{
    /// <summary>
    /// Chooses a shape of the shape library: the shapes the caller accepts, found by typing the
    /// start of a name, each with its area.
    /// </summary>
    public class ShapeDialog : Window
    {
        private readonly ListBox mList;
        private readonly TextBlock mArea;

        private ShapeDialog(DB_Base initial, Func<DB_Base, bool> filter)
        {
            Title = "Shape Library";
            Owner = Application.Current?.MainWindow;
            Width = 360;
            Height = 460;
            WindowStartupLocation = Owner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen;
            ShowInTaskbar = false;

            var shapes = ShapeDatabase.DB.Shapes.Where(filter ?? (s => true)).ToList();
            mList = new ListBox
            {
                ItemsSource = shapes,
                DisplayMemberPath = nameof(DB_Base.SectionName),
                SelectedItem = shapes.FirstOrDefault(s => initial != null && s.IsSameShape(initial))
            };
            mList.MouseDoubleClick += (s, e) => OnOK();
            mList.SelectionChanged += (s, e) => ShowArea();

            var search = new TextBox { Margin = new Thickness(0, 0, 0, 6), ToolTip = "Type the start of a shape's name." };
            search.TextChanged += (s, e) =>
                mList.SelectedItem = shapes.FirstOrDefault(x => x.SectionName.StartsWith(search.Text.Trim(), StringComparison.OrdinalIgnoreCase));

            mArea = new TextBlock { Margin = new Thickness(0, 6, 0, 0) };
            var buttons = DialogButtons.OkCancel(OnOK);

            var dock = new DockPanel { Margin = new Thickness(10) };
            DockPanel.SetDock(search, Dock.Top);
            DockPanel.SetDock(buttons, Dock.Bottom);
            DockPanel.SetDock(mArea, Dock.Bottom);
            dock.Children.Add(search);
            dock.Children.Add(buttons);
            dock.Children.Add(mArea);
            dock.Children.Add(mList);
            Content = dock;
            ShowArea();
        }

        private DB_Base Selected => mList.SelectedItem as DB_Base;

        /// <summary>
        /// The chosen shape, or null when the dialog was cancelled.
        /// </summary>
        public static DB_Base Show(DB_Base initial, Func<DB_Base, bool> filter)
        {
            var dialog = new ShapeDialog(initial, filter);
            return dialog.ShowDialog() == true ? dialog.Selected : null;
        }

        private void ShowArea()
        {
            mArea.Text = Selected == null ? string.Empty : "Area: " + Unit.ShowWithUnit(Selected.Area, ETUnit.AREA_SMALL_UNIT);
        }

        private void OnOK()
        {
            if (Selected != null)
            {
                DialogResult = true;
            }
        }
    }
}
