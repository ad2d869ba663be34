using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.Load
{
    /// <summary>
    /// The building codes the program offers, read from BuildingCodes.txt beside the program.
    /// </summary>
    public static class BuildingCodes
    {
        private const string FILE_NAME = "BuildingCodes.txt";

        private static List<BuildingCode> sCodes;

        private static string FilePath => Path.Combine(DataFolders.ExecutingDirectory().FullName, FILE_NAME);

        /// <summary>
        /// Reads the codes. A missing file or a line that can't be read is reported; the codes read
        /// before it stay available.
        /// </summary>
        public static IReadOnlyList<BaseDataError> LoadDatabase()
        {
            var errors = new List<BaseDataError>();
            sCodes = new List<BuildingCode>();
            string path = FilePath;
            if (!File.Exists(path))
            {
                errors.Add(new BaseDataError("The building code file " + path + " is missing.", "Reinstall the program.", "Building Codes"));
                return errors;
            }

            BuildingCode code = null;
            foreach (string line in File.ReadAllLines(path).Select(l => l.Trim()).Where(l => l.Length > 0 && !l.StartsWith("#")))
            {
                try
                {
                    if (line.StartsWith("["))
                    {
                        string[] parts = line.Trim('[', ']').Split('|').Select(p => p.Trim()).ToArray();
                        code = new BuildingCode(parts[0], parts[1], (CombinationType)Enum.Parse(typeof(CombinationType), parts[2]));
                        sCodes.Add(code);
                    }
                    else
                    {
                        Debugging.AssertObject(code, "load combination before any building code");
                        code.AddCombination(line);
                    }
                }
                catch (Exception ex)
                {
                    errors.Add(new BaseDataError(FILE_NAME + ": " + ex.Message + " (" + line + ")", "Correct or remove the line.", "Building Codes"));
                }
            }
            return errors;
        }

        private static List<BuildingCode> Codes
        {
            get
            {
                if (sCodes == null)
                {
                    LoadDatabase();
                }
                return sCodes;
            }
        }

        public static IEnumerable<string> Names => Codes.Select(c => c.Name);

        /// <summary>
        /// Null for a code that is not offered (e.g. one named in an older project file).
        /// </summary>
        public static BuildingCode Find(string name)
        {
            return Codes.FirstOrDefault(c => c.Name == name);
        }

        /// <summary>
        /// Opens BuildingCodes.txt in a text editor (the one the EDITOR environment variable names,
        /// else the one the system opens text files with) and waits for it to close. When the file
        /// changed the codes are read again and the answer is true.
        /// </summary>
        public static bool ShowCombinationEditor()
        {
            string path = FilePath;
            string before = File.ReadAllText(path);
            string editor = Environment.GetEnvironmentVariable("EDITOR");
            var start = string.IsNullOrEmpty(editor)
                ? new ProcessStartInfo(path) { UseShellExecute = true }
                : new ProcessStartInfo(editor) { ArgumentList = { path } };
            using (var process = Process.Start(start))
                process?.WaitForExit();

            if (File.ReadAllText(path) == before)
                return false;

            foreach (var error in LoadDatabase())
                Log.Warning(error.ToString());
            return true;
        }
    }
}
