using System;
using System.IO;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// Where the program keeps its files: the user's data folder (under the application data
    /// folder), the temporary folder and the program's own folder.
    /// </summary>
    public static class DataFolders
    {
        private static string CustomerFolder =>
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "IXRARIX", "ConcreteSection");

        /// <summary>
        /// The path of a file in the user's data folder; the folder is created when missing.
        /// </summary>
        public static string GetCustomerFilePath(string fileName)
        {
            Directory.CreateDirectory(CustomerFolder);
            return Path.Combine(CustomerFolder, fileName);
        }

        public static string GetTempFile(string fileName) => Path.Combine(Path.GetTempPath(), fileName);

        public static DirectoryInfo ExecutingDirectory() => new DirectoryInfo(AppContext.BaseDirectory);
    }
}
