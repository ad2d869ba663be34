/*
 * Adds the center and edge fillet radii of a rolled double angle to IDoubleAngle. Both are
 * read-only small lengths that may be zero.
 */
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Units;
using System.ComponentModel;

namespace IXRARIX.Data.Shapes
{
    public interface IRolledDoubleAngle : IDoubleAngle, ICrossSectionProperties, IAnalysisBlob
    {
        /// <summary>
        /// r1 is at the intersection of the legs and r2 is at the leg ends, the same attribute
        /// layout IRolledAngle uses.
        /// </summary>
        [Category("Dimensions")]
        [Description("Radius of the fillet at the intersection of the legs, length units."), DisplayName("Center Fillet, r1"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
        double CenterFillet { get; }

        [Category("Dimensions")]
        [Description("Radius of the fillets at the ends of the legs, length units. "), DisplayName("Edge Fillet, r2"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
        double EdgeFillet { get; }
    }
}
