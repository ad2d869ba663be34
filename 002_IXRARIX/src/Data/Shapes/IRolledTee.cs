using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Units;
using System.ComponentModel;

namespace IXRARIX.Data.Shapes
{
    /// <summary>
    /// Describes a rolled tee whose flange and web both taper. Flange thickness is given at the
    /// center fillet and at the edge, and web thickness at the top and bottom. The shape also
    /// carries derived single flange and web thicknesses and three fillet radii: center, flange tip
    /// and web bottom. Measured thicknesses must be positive and radii may be zero.
    /// </summary>
    public interface IRolledTee : ITee, ICrossSectionProperties, IAnalysisBlob
    {
        [Category("Dimensions")]
        [Description("Flange thickness where the flange intersects the center fillet, length units."), DisplayName("Flange Thickness 1"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        double FlangeCenterThickness { get; }

        [Category("Dimensions")]
        [Description("Flange thickness at the edge, or where the flange intersects the flange fillet, length units."), DisplayName("Flange Thickness 2"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        double FlangeEdgeThickness { get; }

        /// <summary>
        /// "Top" here is the flange end of the web, and "Bottom" is the free end where r3 sits.
        /// </summary>
        [Category("Dimensions")]
        [Description("Thickness at the top of the web, length units."), DisplayName("Web Thickness 1"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        double TopWebThickness { get; }

        [Category("Dimensions")]
        [Description("Thickness at the bottom of the web, length units."), DisplayName("Web Thickness 2"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        double BottomWebThickness { get; }

        /// <summary>
        /// This redeclares ITee.FlangeThickness under Derived Dimensions, so through an IRolledTee
        /// reference it binds here. One public property can implement both.
        /// </summary>
        [Category("Derived Dimensions")]
        double FlangeThickness { get; }

        /// <summary>
        /// Like FlangeThickness above, this hides ITee.WebThickness and has no units or description
        /// of its own.
        /// </summary>
        [Category("Derived Dimensions")]
        double WebThickness { get; }

        [Category("Dimensions")]
        [Description("Radius of the fillet at the intersection of the flange and web, length units."), DisplayName("Center Fillet, r1"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
        double CenterFillet { get; }

        [Category("Dimensions")]
        [Description("Radius of the fillet at the end of the flange, length units."), DisplayName("Flange Fillet, r2"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
        double FlangeFillet { get; }

        /// <summary>
        /// r3 has no counterpart in the other rolled shapes, which have only r1 and r2.
        /// </summary>
        [Category("Dimensions")]
        [Description("Radius of the fillet at the bottom of the web, length units."), DisplayName("Web Fillet, r3"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
        double WebFillet { get; }
    }
}
