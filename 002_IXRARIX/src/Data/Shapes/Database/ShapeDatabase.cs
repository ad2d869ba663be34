using System;
using System.Collections.Generic;
using System.Linq;
using IXRARIX.Design.Members.Concrete;

namespace IXRARIX.Data.Shapes.Database
{
    /// <summary>
    /// The shape library: the reinforcing bars, imperial (ASTM A615, Grade 60) under
    /// "IXRARIX\Rebar\English\" and metric (CSA G30.18, 400W) under "IXRARIX\Rebar\Metric\".
    /// </summary>
    public class ShapeDatabase
    {
        private readonly List<DB_Base> mShapes;

        public static readonly ShapeDatabase DB = new ShapeDatabase();

        private ShapeDatabase()
        {
            mShapes = Enum.GetValues(typeof(RebarSize)).Cast<RebarSize>().Select(size =>
            {
                bool metric = size >= RebarSize.REBAR_10M;
                string name = Rebar.RebarSizeName(size);
                return (DB_Base)new DB_Rebar((metric ? @"IXRARIX\Rebar\Metric\" : @"IXRARIX\Rebar\English\") + name, name,
                    metric ? "G30.18 Gr 400W" : "A615 Gr 60", size);
            }).ToList();
        }

        /// <summary>
        /// Every shape of the library, in library order.
        /// </summary>
        public IReadOnlyList<DB_Base> Shapes => mShapes;

        /// <summary>
        /// Null when no shape has that path.
        /// </summary>
        public DB_Base FindShapeByPath(string path, bool ignoreCase)
        {
            return mShapes.FirstOrDefault(s => string.Equals(s.Path, path, ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal));
        }

        /// <summary>
        /// The first shape of that name, or null.
        /// </summary>
        /// <param name="exactMatch">False also takes a name that starts with the one given.</param>
        public DB_Base FindShape(string name, bool ignoreCase = true, bool exactMatch = true)
        {
            return FindShape<DB_Base>(name, ignoreCase, exactMatch);
        }

        public T FindShape<T>(string name, bool ignoreCase = true, bool exactMatch = true) where T : DB_Base
        {
            StringComparison comparison = ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
            return mShapes.OfType<T>().FirstOrDefault(s => exactMatch ? string.Equals(s.SectionName, name, comparison) : s.SectionName.StartsWith(name, comparison));
        }
    }
}
