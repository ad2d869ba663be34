using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.Materials
{
    /// <summary>
    /// The material library, read at program start from Materials.txt beside the program.
    /// </summary>
    public class MaterialDatabase
    {
        private const string FILE_NAME = "Materials.txt";

        private static MaterialDatabase sDB = new MaterialDatabase(new List<BaseMaterial>());

        private readonly List<BaseMaterial> mMaterials;

        private MaterialDatabase(List<BaseMaterial> materials)
        {
            mMaterials = materials;
        }

        /// <summary>
        /// The loaded library; empty until LoadDatabase runs.
        /// </summary>
        public static MaterialDatabase DB => sDB;

        /// <summary>
        /// Reads the library. A missing file or a line that can't be read is reported; the other
        /// materials stay available.
        /// </summary>
        public static IReadOnlyList<BaseDataError> LoadDatabase()
        {
            var errors = new List<BaseDataError>();
            var materials = new List<BaseMaterial>();
            string path = System.IO.Path.Combine(DataFolders.ExecutingDirectory().FullName, FILE_NAME);
            if (!File.Exists(path))
            {
                errors.Add(new BaseDataError("The material library " + path + " is missing.", "Reinstall the program.", "Materials"));
            }
            else
            {
                foreach (string line in File.ReadAllLines(path).Select(l => l.Trim()).Where(l => l.Length > 0 && !l.StartsWith("#")))
                {
                    string[] parts = line.Split('|').Select(p => p.Trim()).ToArray();
                    BaseMaterial material = parts.Length == 5 ? Parse(parts) : null;
                    string error = material == null ? "unknown material line" : material.IsValid();
                    if (error != null)
                    {
                        errors.Add(new BaseDataError(FILE_NAME + ": " + error + " (" + line + ")", "Correct or remove the line.", "Materials"));
                    }
                    else
                    {
                        materials.Add(material);
                    }
                }
            }
            sDB = new MaterialDatabase(materials);
            return errors;
        }

        private static BaseMaterial Parse(string[] parts)
        {
            if (!double.TryParse(parts[3], NumberStyles.Float, CultureInfo.InvariantCulture, out double e)
                || !double.TryParse(parts[4], NumberStyles.Float, CultureInfo.InvariantCulture, out double strength))
            {
                return null;
            }
            switch (parts[2])
            {
                case "Concrete": return new Concrete(parts[0], parts[1], e, strength);
                case "Steel": return new Steel(parts[0], parts[1], e, strength);
                default: return null;
            }
        }

        /// <summary>
        /// Every material of the library, in library order.
        /// </summary>
        public IReadOnlyList<BaseMaterial> Materials => mMaterials;

        /// <summary>
        /// Null when the library has no material at that path.
        /// </summary>
        public BaseMaterial MaterialFromPath(string path)
        {
            return mMaterials.FirstOrDefault(m => string.Equals(m.Path, path, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Null when the library has no material of that name.
        /// </summary>
        public BaseMaterial MaterialFromShortName(string shortName)
        {
            return mMaterials.FirstOrDefault(m => string.Equals(m.ShortName, shortName, StringComparison.OrdinalIgnoreCase));
        }
    }
}
