using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace IXRARIX.UI.Dialogs
{
    /// <summary>
    /// Asks a question whose answer is one of several options, each a radio button; the first is
    /// chosen at the start.
    /// </summary>
    public class MultipleChoice : Window
    {
        private readonly RadioButton[] mOptions;

        public MultipleChoice(Window owner, string title, string question, string[] options)
        {
            Owner = owner;
            Title = title;
            SizeToContent = SizeToContent.WidthAndHeight;
            ResizeMode = ResizeMode.NoResize;
            WindowStartupLocation = owner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen;
            ShowInTaskbar = false;

            var panel = new StackPanel { Margin = new Thickness(12), MinWidth = 280, MaxWidth = 520 };
            panel.Children.Add(new TextBlock { Text = question, TextWrapping = TextWrapping.Wrap, Margin = new Thickness(0, 0, 0, 8) });

            mOptions = options.Select(o => new RadioButton { Content = o, GroupName = "Choice", Margin = new Thickness(8, 2, 0, 2) }).ToArray();
            foreach (var option in mOptions)
            {
                panel.Children.Add(option);
            }
            if (mOptions.Length > 0)
            {
                mOptions[0].IsChecked = true;
            }

            panel.Children.Add(DialogButtons.OkCancel(() => DialogResult = true));
            Content = panel;
        }

        /// <summary>
        /// The index of the chosen option.
        /// </summary>
        public int Choice => System.Array.FindIndex(mOptions, o => o.IsChecked == true);
    }
}
