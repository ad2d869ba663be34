using IXRARIX.Data.Preferences;

namespace IXRARIX.Data
{
    /// <summary>
    /// The program's list of recently used project files.
    /// </summary>
    public static class HistoryFiles
    {
        /// <summary>
        /// How many recent files the File menu and the start screen list.
        /// </summary>
        public static readonly IntPreference HistoryFileCount = new IntPreference("Recent Files", 10, 0, 30);

        /// <summary>
        /// The recent files themselves, newest first, separated by '|' (no file name holds one);
        /// the program's settings keep them between runs.
        /// </summary>
        public static readonly StringPreference RecentFiles = new StringPreference("Recent File List", "");
    }
}
