using System;
using System.Collections.Generic;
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

        /// <summary>
        /// Reads the codes. A missing file or a line that can't be read is reported; the codes read
        /// before it stay available.
        /// </summary>
        public static IReadOnlyList<BaseDataError> LoadDatabase()
        {
            var errors = new List<BaseDataError>();
            sCodes = new List<BuildingCode>();
            string path = Path.Combine(DataFolders.ExecutingDirectory().FullName, FILE_NAME);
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
        /// The codes are edited in BuildingCodes.txt; this program has no editor window for them,
        /// so nothing changes here.
        /// </summary>
        public static bool ShowCombinationEditor()
        {
            return false;
        }
    }
}
