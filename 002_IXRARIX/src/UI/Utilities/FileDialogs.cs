using System.Linq;
using Microsoft.Win32;

namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// The file dialogs of the export commands.
    /// </summary>
    public static class FileDialogs
    {
        /// <summary>
        /// Asks where to write a file of one of the given types.
        /// </summary>
        /// <param name="title">What is exported, shown in the dialog's title ("Export DXF/DWG").</param>
        /// <param name="typeNames">A name for each file type, in the order of the extensions.</param>
        /// <param name="extensions">The extensions with their dot; the first is the default.</param>
        /// <param name="path">The chosen file, or null when the dialog was cancelled.</param>
        /// <returns>True when a file was chosen.</returns>
        public static bool GetFilePathAndName(string title, string[] typeNames, string[] extensions, out string path)
        {
            // "DXF File (*.dxf)|*.dxf|DWG File (*.dwg)|*.dwg"
            var filter = string.Join("|", extensions.Select((ext, i) => string.Format("{0} (*{1})|*{1}", typeNames[i], ext)));
            var dialog = new SaveFileDialog
            {
                Title = "Export " + title,
                Filter = filter,
                DefaultExt = extensions.FirstOrDefault(),
                AddExtension = true,
                OverwritePrompt = true
            };

            path = dialog.ShowDialog() == true ? dialog.FileName : null;
            return path != null;
        }
    }
}
