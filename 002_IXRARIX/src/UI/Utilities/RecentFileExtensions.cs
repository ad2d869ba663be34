using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using IXRARIX.Core.Utility;

namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// The recent and example project lists of the start screen and the ribbon's file menu.
    /// </summary>
    public static class RecentFileExtensions
    {
        /// <summary>
        /// The recent files that still exist, newest first as the list holds them.
        /// </summary>
        public static IEnumerable<RecentFileItem> Items(this IEnumerable<string> recentFiles)
            => recentFiles.Where(File.Exists).Select(f => new RecentFileItem(f));

        /// <summary>
        /// The example projects shipped in the Examples folder beside the program, by name.
        /// </summary>
        public static ObservableCollection<RecentFileItem> SetupExampleFiles(string fileExtension)
        {
            var folder = Path.Combine(DataFolders.ExecutingDirectory().FullName, Strings.ExamplesFolder);
            if (!Directory.Exists(folder))
                return new ObservableCollection<RecentFileItem>();
            var pattern = "*." + fileExtension.TrimStart('.');
            return new ObservableCollection<RecentFileItem>(Directory.GetFiles(folder, pattern).OrderBy(f => f).Select(f => new RecentFileItem(f)));
        }
    }
}
