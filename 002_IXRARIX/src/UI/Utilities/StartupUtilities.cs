using System.IO;
using System.Windows;
using System.Windows.Controls;

namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// The start screen's buttons for the example projects.
    /// </summary>
    public static class StartupUtilities
    {
        /// <summary>
        /// A button that opens an example project, named by its file.
        /// </summary>
        public class ExampleButton : Button
        {
            public ExampleButton(RecentFileItem item)
            {
                Item = item;
            }

            public RecentFileItem Item { get; }
        }

        /// <summary>
        /// The example's button in a cell of the examples panel.
        /// </summary>
        public static Grid CreateGrid(RecentFileItem item, RoutedEventHandler click)
        {
            var button = new ExampleButton(item)
            {
                Content = Path.GetFileNameWithoutExtension(item.FilePath),
                ToolTip = item.FilePath,
                Margin = new Thickness(5),
                MinWidth = 120
            };
            button.Click += click;
            var grid = new Grid();
            grid.Children.Add(button);
            return grid;
        }
    }
}
