using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Units;
using IXRARIX.Data.UI;
using IXRARIX.UI.Dialogs;

namespace IXRARIX.ConcreteSection.Dialogs
{
    /// <summary>
    /// Asks for column lines by position: the X positions of vertical lines (labelled 1, 2, ...)
    /// and the Y positions of horizontal lines (labelled A, B, ...), in the length unit shown,
    /// separated by commas or spaces, each taking the first label no line has. Positions the
    /// project already has a line at are skipped; the project spans the lines over the model.
    /// </summary>
    public class CustomColumnLines : Window
    {
        private readonly TextBox mXPositions = new TextBox { MinWidth = 320, Margin = new Thickness(0, 2, 0, 8) };
        private readonly TextBox mYPositions = new TextBox { MinWidth = 320, Margin = new Thickness(0, 2, 0, 8) };
        private readonly ColumnLines mExisting;
        private List<ColumnLineXY> mLines = new List<ColumnLineXY>();

        private CustomColumnLines(ColumnLines existing)
        {
            mExisting = existing;
            Owner = Application.Current?.MainWindow;
            Title = "Custom Column Lines";
            SizeToContent = SizeToContent.WidthAndHeight;
            ResizeMode = ResizeMode.NoResize;
            WindowStartupLocation = Owner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen;
            ShowInTaskbar = false;

            string unit = Unit.showUnit(ETUnit.LENGTH_SMALL_UNIT);
            var panel = new StackPanel { Margin = new Thickness(12) };
            panel.Children.Add(new TextBlock { Text = "X positions of vertical column lines (" + unit + ")" });
            panel.Children.Add(mXPositions);
            panel.Children.Add(new TextBlock { Text = "Y positions of horizontal column lines (" + unit + ")" });
            panel.Children.Add(mYPositions);
            panel.Children.Add(DialogButtons.OkCancel(OnOK));
            Content = panel;
        }

        /// <summary>
        /// The new column lines the user asks for; empty when cancelled.
        /// </summary>
        public static List<ColumnLineXY> GetLines(ColumnLines existing)
        {
            var dialog = new CustomColumnLines(existing);
            return dialog.ShowDialog() == true ? dialog.mLines : new List<ColumnLineXY>();
        }

        private void OnOK()
        {
            List<double> xs = Positions(mXPositions.Text);
            List<double> ys = Positions(mYPositions.Text);
            if (xs == null || ys == null)
            {
                MessageBox.Show(this, "Please enter the positions as numbers, separated by commas or spaces.", Title);
                return;
            }

            var existing = mExisting?.GridLines ?? new List<ColumnLineXY>();
            mLines = new List<ColumnLineXY>();
            foreach (double x in xs.Distinct().OrderBy(v => v))
                Add(existing, ColumnLineXY.ETGridLineXYDir.Y, new Point3D(x, 0));
            foreach (double y in ys.Distinct().OrderBy(v => v))
                Add(existing, ColumnLineXY.ETGridLineXYDir.X, new Point3D(0, y));
            DialogResult = true;
        }

        private void Add(List<ColumnLineXY> existing, ColumnLineXY.ETGridLineXYDir direction, Point3D place)
        {
            var line = new ColumnLineXY(direction, ColumnLines.NextLabel(direction, existing.Concat(mLines).Select(l => l.Label)), place, new Point3D(place), true);
            if (!existing.Any(l => l.Direction == direction && Core.Utility.DoubleUtility.Equals(l.Offset, line.Offset)))
                mLines.Add(line);
        }

        /// <summary>
        /// The typed positions in model units, or null when one is not a length.
        /// </summary>
        private static List<double> Positions(string text)
        {
            var values = new List<double>();
            foreach (string part in text.Split(new[] { ',', ';', ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries))
            {
                double value = Unit.parse(ETUnit.LENGTH_SMALL_UNIT, part, out ETUnitError error, ETUnitRange.ANY_VALUE);
                if (error != ETUnitError.NO_UNIT_ERROR)
                    return null;
                values.Add(value);
            }
            return values;
        }
    }
}
