using System.Windows;
using IXRARIX.Core.Licensing;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// Message boxes tied to the program's main window, so they open over it and block it while
    /// they are shown. Without a caption the product's name is the title.
    /// </summary>
    public static class MessageBoxLink
    {
        public static void ShowWarning(string message, string caption)
        {
            Show(message, caption, MessageBoxButton.OK, MessageBoxImage.Warning);
        }

        public static bool AskYesOrNo(string question, string caption)
        {
            return Show(question, caption, MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.Yes;
        }

        /// <summary>
        /// True for Yes, false for No, null for Cancel (or the box closed).
        /// </summary>
        public static bool? AskYesNoOrCancel(string question, string caption)
        {
            switch (Show(question, caption, MessageBoxButton.YesNoCancel, MessageBoxImage.Question))
            {
                case MessageBoxResult.Yes:
                    return true;
                case MessageBoxResult.No:
                    return false;
                default:
                    return null;
            }
        }

        private static MessageBoxResult Show(string text, string caption, MessageBoxButton buttons, MessageBoxImage image)
        {
            caption = caption ?? Product.Information?.Name ?? string.Empty;
            var owner = Application.Current?.MainWindow;
            return owner != null && owner.IsVisible
                ? MessageBox.Show(owner, text, caption, buttons, image)
                : MessageBox.Show(text, caption, buttons, image);
        }
    }
}
