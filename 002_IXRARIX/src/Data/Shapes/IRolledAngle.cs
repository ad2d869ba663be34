/*
 * Adds the two fillet radii of a rolled angle to IAngle. Both are read-only small lengths that may
 * be zero, under the NOT_NEGATIVE_VALUE range.
 */
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Units;
using System.ComponentModel;

namespace IXRARIX.Data.Shapes
{
    public interface IRolledAngle : IAngle, ICrossSectionProperties, IAnalysisBlob
    {
        /// <summary>
        /// r1 is the fillet where the two legs meet, and r2 below is the fillet at the leg tips.
        /// </summary>
        [Category("Dimensions")]
        [Description("Radius of the fillet at the intersection of the legs, length units."), DisplayName("Center Fillet, r1"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
        double CenterFillet { get; }

        [Category("Dimensions")]
        [Description("Radius of the fillets at the ends of the legs, length units."), DisplayName("Edge Fillet, r2"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
        double EdgeFillet { get; }
    }
}
