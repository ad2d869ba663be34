/*
 * Extends I_IShape for rolled I-shapes with flange thicknesses at the center fillet and at the
 * edge, a derived flange thickness, and center and edge fillet radii. Thicknesses are marked
 * positive and radii non-negative.
 */
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Units;
using System.ComponentModel;

namespace IXRARIX.Data.Shapes
{
    public interface IRolledIShape : I_IShape, ICrossSectionProperties, IAnalysisBlob
    {
        [Category("Dimensions")]
        [Description("Flange thickness where the flange intersects the center fillet, length units."), DisplayName("Flange Thickness 1"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        double FlangeCenterThickness { get; }

        [Category("Dimensions")]
        [Description("Flange thickness at the edge, or where the flange intersects the edge fillet, length units."), DisplayName("Flange Thickness 2"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        double FlangeEdgeThickness { get; }

        /// <summary>
        /// This redeclares I_IShape.FlangeThickness under Derived Dimensions, so through an
        /// IRolledIShape reference it binds here. One public property on an implementing class
        /// satisfies both declarations.
        /// </summary>
        [Category("Derived Dimensions")]
        double FlangeThickness { get; }

        /// <summary>
        /// r1 sits at the flange-to-web junction, and r2 below sits at the flange tip.
        /// </summary>
        [Category("Dimensions")]
        [Description("Radius of the fillet at the intersection of the flange and web, length units."), DisplayName("Center Fillet, r1"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
        double CenterFillet { get; }

        [Category("Dimensions")]
        [Description("Radius of the fillet at the end of the flange, length units."), DisplayName("Edge Fillet, r2"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
        double EdgeFillet { get; }
    }
}
