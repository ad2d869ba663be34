using System.Windows;
using System.Windows.Controls;

namespace IXRARIX.UI.Dialogs
{
    /// <summary>
    /// The rows of the two-column grids built in code: a label on the left, its editor on the right.
    /// </summary>
    public static class GridRows
    {
        /// <summary>
        /// Adds the label and its editor as the grid's next row, as tall as they need.
        /// </summary>
        public static void Add(Grid grid, FrameworkElement label, FrameworkElement editor)
        {
            int row = grid.RowDefinitions.Count;
            grid.RowDefinitions.Add(new RowDefinition { Height = GridLength.Auto });
            Grid.SetRow(label, row);
            Grid.SetRow(editor, row);
            Grid.SetColumn(editor, 1);
            grid.Children.Add(label);
            grid.Children.Add(editor);
        }
    }
}
