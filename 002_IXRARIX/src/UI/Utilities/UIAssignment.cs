using System.Collections.Generic;
using System.Linq;
using System.Windows;
using IXRARIX.Core.Utility;
using Microsoft.Win32;

namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// Gives the WPF-free framework its UI: the hooks MessageBoxLink and ProjectFile leave for the
    /// application get their WPF implementations. Called once at start, before any file is opened.
    /// </summary>
    public static class UIAssignment
    {
        public static void SetUI()
        {
            MessageBoxLink.AskYesNoOrCancel = (message, caption) =>
            {
                MessageBoxResult answer = MessageBox.Show(message, caption, MessageBoxButton.YesNoCancel, MessageBoxImage.Question);
                return answer == MessageBoxResult.Cancel ? (bool?)null : answer == MessageBoxResult.Yes;
            };
            MessageBoxLink.AskYesOrNo = (message, caption) =>
                MessageBox.Show(message, caption, MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.Yes;
            MessageBoxLink.ShowWarning = (message, caption) =>
                MessageBox.Show(message, caption, MessageBoxButton.OK, MessageBoxImage.Warning);
            ProjectFile.ShowOpenFileDialog = ShowOpenFileDialog;
            ProjectFile.ShowSaveAsFileDialog = ShowSaveAsFileDialog;
            // This program's project files begin with their header string (CS.Write); their
            // image is in the layout block at the end, so there is nothing in front to skip.
            ProjectFile.ScrapeOffLegacyFileImage = reader => { };
        }

        private static string ProjectFilter(IReadonlyProjectFile file)
        {
            return file.FileDescription + " (*" + file.FileExtension + ")|*" + file.FileExtension;
        }

        private static string ShowOpenFileDialog(IReadonlyProjectFile file, string directoryPath)
        {
            var dialog = new OpenFileDialog { Filter = ProjectFilter(file), InitialDirectory = directoryPath };
            return dialog.ShowDialog() == true ? dialog.FileName : null;
        }

        /// <summary>
        /// The project's own file type is filter 0, the extra filters follow in their order.
        /// </summary>
        private static string ShowSaveAsFileDialog(IReadonlyProjectFile file, IEnumerable<string> extraFilters, out int filterIndex)
        {
            var dialog = new SaveFileDialog
            {
                Filter = string.Join("|", new[] { ProjectFilter(file) }.Concat(extraFilters)),
                InitialDirectory = file.DefaultPath,
                FileName = file.CurrentName ?? "",
                DefaultExt = file.FileExtension
            };
            bool saved = dialog.ShowDialog() == true;
            filterIndex = saved ? dialog.FilterIndex - 1 : 0;
            return saved ? dialog.FileName : null;
        }
    }
}
