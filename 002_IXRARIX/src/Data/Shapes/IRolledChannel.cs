/*
 * Describes a rolled channel whose flange thickness is given at two places, at the center fillet
 * and at the edge, together with a derived flange thickness and two fillet radii. The two measured
 * thicknesses must be positive, while the radii may be zero.
 */
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Units;
using System.ComponentModel;

namespace IXRARIX.Data.Shapes
{
    public interface IRolledChannel : IChannel, ICrossSectionProperties, IAnalysisBlob
    {
        [Category("Dimensions")]
        [Description("Thickness of the flange where the flange intersects the center fillet, length units."), DisplayName("Flange Thickness 1"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        double FlangeCenterThickness { get; }

        [Category("Dimensions")]
        [Description("Thickness of the flange at the at the edge, or where the flange intersects the edge fillet, length units."), DisplayName("Flange Thickness 2"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        double FlangeEdgeThickness { get; }

        /// <summary>
        /// Unlike its neighbours, this property carries only the Derived Dimensions category, with
        /// no description, display name or unit tag. How it combines the two measured thicknesses
        /// is left to the implementer.
        /// </summary>
        [Category("Derived Dimensions")]
        double FlangeThickness { get; }

        [Category("Dimensions")]
        [Description("Radius of the fillet at the intersection of the flange and web, length units."), DisplayName("Center Fillet, r1"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
        double CenterFillet { get; }

        [Category("Dimensions")]
        [Description("Radius of the fillet at the end of the flange, length units."), DisplayName("Edge Fillet, r2"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
        double EdgeFillet { get; }
    }
}
