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
    /// Asks for column lines by position: the X positions of vertical lines (labelled A, B, ...)
    /// and the Y positions of horizontal lines (labelled 1, 2, ...), in the length unit shown,
    /// separated by commas or spaces. Positions the project already has a line at are skipped.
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
            // Lines reach across the positions asked for and the lines there are, a little beyond.
            var allX = xs.Concat(existing.Where(l => l.Direction == ColumnLineXY.ETGridLineXYDir.Y).Select(l => l.X)).DefaultIfEmpty(0.0).ToList();
            var allY = ys.Concat(existing.Where(l => l.Direction == ColumnLineXY.ETGridLineXYDir.X).Select(l => l.Y)).DefaultIfEmpty(0.0).ToList();
            double margin = Math.Max(1.0, 0.1 * Math.Max(allX.Max() - allX.Min(), allY.Max() - allY.Min()));
            double xMin = allX.Min() - margin, xMax = allX.Max() + margin;
            double yMin = allY.Min() - margin, yMax = allY.Max() + margin;

            mLines = new List<ColumnLineXY>();
            int letters = existing.Count(l => l.Direction == ColumnLineXY.ETGridLineXYDir.Y);
            foreach (double x in xs.Distinct().OrderBy(v => v))
            {
                if (existing.Any(l => l.Direction == ColumnLineXY.ETGridLineXYDir.Y && Core.Utility.DoubleUtility.Equals(l.X, x)))
                    continue;
                mLines.Add(new ColumnLineXY(ColumnLineXY.ETGridLineXYDir.Y, Letter(letters++), new Point3D(x, yMin), new Point3D(x, yMax), true));
            }
            int numbers = existing.Count(l => l.Direction == ColumnLineXY.ETGridLineXYDir.X);
            foreach (double y in ys.Distinct().OrderBy(v => v))
            {
                if (existing.Any(l => l.Direction == ColumnLineXY.ETGridLineXYDir.X && Core.Utility.DoubleUtility.Equals(l.Y, y)))
                    continue;
                mLines.Add(new ColumnLineXY(ColumnLineXY.ETGridLineXYDir.X, (++numbers).ToString(), new Point3D(xMin, y), new Point3D(xMax, y), true));
            }
            DialogResult = true;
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

        /// <summary>
        /// A, B, ..., Z, AA, AB, ...
        /// </summary>
        private static string Letter(int index)
        {
            string label = string.Empty;
            for (index++; index > 0; index = (index - 1) / 26)
                label = (char)('A' + (index - 1) % 26) + label;
            return label;
        }
    }
}
