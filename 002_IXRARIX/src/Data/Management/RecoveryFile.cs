using System.IO;
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.Management
{
    /// <summary>
    /// The copy of the open project that the controller writes when the program crashes, kept in
    /// the user's data folder until the next start offers it.
    /// </summary>
    public class RecoveryFile
    {
        public static RecoveryFile Instance { get; } = new RecoveryFile();

        private RecoveryFile()
        {
        }

        /// <summary>
        /// Where the crash copy of a project with this extension is written.
        /// </summary>
        public string CrashProtectionPath(string fileExtension) => DataFolders.GetCustomerFilePath("CrashRecovery" + fileExtension);

        /// <summary>
        /// The project a crash left behind, or null. It is offered once: the copy is moved to the
        /// temporary folder as "Recovered" with the extension, and that path is returned.
        /// </summary>
        public string FindCrashProtectionProject(string fileExtension)
        {
            var crashPath = CrashProtectionPath(fileExtension);
            if (!File.Exists(crashPath))
                return null;

            var recovered = DataFolders.GetTempFile("Recovered" + fileExtension);
            File.Copy(crashPath, recovered, true);
            File.Delete(crashPath);
            return recovered;
        }
    }
}
