using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// String values under a registry-style key. They are kept in Registry.txt in the user data
    /// folder, one "root\key\name=value" line each, so they work where there is no Windows registry.
    /// </summary>
    public class SimpleRegistry
    {
        public enum Base
        {
            HKCU
        }

        private static readonly object sLock = new object();
        private readonly string mPrefix;

        public SimpleRegistry(string key, Base root)
        {
            mPrefix = root + "\\" + key.Trim('\\') + "\\";
        }

        private static string FilePath => DataFolders.GetCustomerFilePath("Registry.txt");

        private static Dictionary<string, string> ReadAll()
        {
            var values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            if (File.Exists(FilePath))
                foreach (var line in File.ReadAllLines(FilePath))
                {
                    int split = line.IndexOf('=');
                    if (split > 0)
                        values[line.Substring(0, split)] = line.Substring(split + 1);
                }
            return values;
        }

        /// <summary>
        /// The value stored under the name, or null when there is none.
        /// </summary>
        public string GetString(string name)
        {
            lock (sLock)
                return ReadAll().TryGetValue(mPrefix + name, out string value) ? value : null;
        }

        public void SetString(string name, string value)
        {
            lock (sLock)
            {
                var values = ReadAll();
                values[mPrefix + name] = (value ?? "").Replace("\r", " ").Replace("\n", " ");
                File.WriteAllLines(FilePath, values.Select(pair => pair.Key + "=" + pair.Value));
            }
        }
    }
}
