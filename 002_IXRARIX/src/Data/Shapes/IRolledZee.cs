/*
 * Adds the center and edge fillet radii of a rolled zee to IZee. Both are non-negative small
 * lengths.
 */
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Units;
using System.ComponentModel;

namespace IXRARIX.Data.Shapes
{
    public interface IRolledZee : IZee, ICrossSectionProperties, IAnalysisBlob
    {
        /// <summary>
        /// r1 is at the flange-to-web junction and r2 is at the flange end, as in the rolled
        /// channel.
        /// </summary>
        [Category("Dimensions")]
        [Description("Radius of the fillet at the intersection of the flange and web, length units."), DisplayName("Center Fillet, r1"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
        double CenterFillet { get; }

        [Category("Dimensions")]
        [Description("Radius of the fillet at the end of the flange, length units."), DisplayName("Edge Fillet, r2"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
        double EdgeFillet { get; }
    }
}
