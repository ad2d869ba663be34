using System.Collections.Generic;
using System.Linq;
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.Shapes
{
    /// <summary>
    /// The names a shape source is shown by in the shape drop-downs, and back.
    /// </summary>
    public static class ShapeSourceExtensions
    {
        /// <summary>
        /// The sources a user picks a new shape from.
        /// </summary>
        public static readonly IReadOnlyList<ShapeSource> DBAndParametricOnly = new[] { ShapeSource.DatabaseShape, ShapeSource.StandardParametric };

        /// <summary>
        /// "Database Shape", "Standard Parametric".
        /// </summary>
        public static string Name(this ShapeSource source) => source.GetNiceName();

        /// <summary>
        /// The source with this name, or null for any other text (such as a shape's own name).
        /// </summary>
        public static ShapeSource? Parse(string name)
        {
            return System.Enum.GetValues(typeof(ShapeSource)).Cast<ShapeSource?>().FirstOrDefault(s => s.Value.Name() == name);
        }
    }
}
