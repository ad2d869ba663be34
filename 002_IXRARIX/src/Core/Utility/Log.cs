using System;
using System.Diagnostics;
using System.IO;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// The program's log: time-stamped lines appended to Log.txt in the user data folder, and
    /// written to the trace listeners.
    /// </summary>
    public static class Log
    {
        private static readonly object sLock = new object();

        public static void Information(string message) => Write("Information", message);

        public static void Warning(string message) => Write("Warning", message);

        public static void Error(string message) => Write("Error", message);

        private static void Write(string level, string message)
        {
            string line = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + level + ": " + message;
            Trace.WriteLine(line);
            lock (sLock)
            {
                // A log that cannot be written must not stop the program.
                try { File.AppendAllText(DataFolders.GetCustomerFilePath("Log.txt"), line + Environment.NewLine); }
                catch (IOException) { }
                catch (UnauthorizedAccessException) { }
            }
        }
    }
}
