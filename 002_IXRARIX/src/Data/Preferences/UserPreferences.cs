using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.Preferences
{
    /// <summary>
    /// A product's preferences in named categories, kept in the user's data folder as
    /// "&lt;product&gt; &lt;major version&gt; &lt;name&gt;.xml":
    /// &lt;UserPreferences&gt;&lt;Category Name="..."&gt;&lt;Preference Name="..."&gt;value
    /// text&lt;/Preference&gt;...&lt;/Category&gt;...&lt;/UserPreferences&gt;.
    /// The preferences themselves are static objects of the program, so loading sets the values
    /// every part of the program reads.
    /// </summary>
    public abstract class UserPreferences
    {
        /// <summary>
        /// Dots per inch of graphics sent to the printer or the clipboard.
        /// </summary>
        public static readonly PhysicalPreference GraphicPrintResolution =
            new PhysicalPreference("Print Resolution", 300, ETUnit.UNITLESS_UNIT, 72, 1200);

        private readonly List<PreferenceCategory> mCategories = new List<PreferenceCategory>();
        private readonly string mFileName;

        protected UserPreferences(string productName, string majorVersion, string name)
        {
            mFileName = productName + " " + majorVersion + " " + name + ".xml";
        }

        /// <summary>
        /// The categories in the order they were added.
        /// </summary>
        public IReadOnlyList<IPreferenceCategory> Categories => mCategories;

        private string FilePath => DataFolders.GetCustomerFilePath(mFileName);

        protected IPreferenceCategory AddCategory(string name)
        {
            var category = new PreferenceCategory(name);
            mCategories.Add(category);
            return category;
        }

        /// <summary>
        /// Reads the values saved last. Without a file every preference keeps its default; a value
        /// that is missing, unknown or no longer valid keeps the value it has.
        /// </summary>
        public void Load()
        {
            string path = FilePath;
            if (!File.Exists(path))
                return;

            XElement root;
            try
            {
                root = XElement.Load(path);
            }
            catch (XmlException e)
            {
                Log.Warning("Preferences file " + path + " is unreadable, defaults are used: " + e.Message);
                return;
            }

            foreach (XElement c in root.Elements("Category"))
            {
                var category = mCategories.FirstOrDefault(x => x.Name == (string)c.Attribute("Name"));
                if (category == null)
                    continue;
                foreach (XElement p in c.Elements("Preference"))
                {
                    var preference = category.Preferences.FirstOrDefault(x => x.Name == (string)p.Attribute("Name"));
                    if (preference != null && !preference.SetValue(p.Value))
                        Log.Warning("Preference " + preference.Name + ": '" + p.Value + "' is not a valid value");
                }
            }
        }

        public void Save()
        {
            new XElement("UserPreferences",
                         mCategories.Select(c => new XElement("Category", new XAttribute("Name", c.Name),
                             c.Preferences.Select(p => new XElement("Preference", new XAttribute("Name", p.Name), p.ValueText)))))
                .Save(FilePath);
        }
    }
}
