/*
 * Declares an I-shape's flange width, web and flange thicknesses, two optional warping properties
 * and kdes. Thicknesses must be positive. The warping values are nullable, so a shape can leave
 * them unset.
 */
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Units;
using System.ComponentModel;

namespace IXRARIX.Data.Shapes
{
    public interface I_IShape : ICrossSectionProperties, IAnalysisBlob
    {
        /// <summary>
        /// Width carries only the bf abbreviation, with no category, description or unit tag.
        /// </summary>
        [Abbreviation("bf")]
        double Width { get; }

        [Category("Dimensions")]
        [Description("Thickness of the web, length units."), DisplayName("Web Thickness"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE), Abbreviation("tw")]
        double WebThickness { get; }

        [Category("Dimensions")]
        [Description("Average thickness of the flange, length units."), DisplayName("Flange Thickness"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE), Abbreviation("tf")]
        double FlangeThickness { get; }

        /// <summary>
        /// Wno is typed in small-area units, matching its length-squared description.
        /// </summary>
        [Category("Cross-Section Properties")]
        [Description("Maximum value of the normalized warping function (see AISC Design Guide 9), length^2 units."), DisplayName("Wno"), Units(ETUnit.AREA_SMALL_UNIT)]
        double? Wno { get; }

        /// <summary>
        /// SwMax uses inertia units for its length to the fourth power. Null means no value was
        /// supplied.
        /// </summary>
        [Category("Cross-Section Properties")]
        [Description("Maximum value of the warping statical moment function (see AISC Design Guide 9), length^4 units."), DisplayName("SwMax"), Units(ETUnit.INERTIA_UNIT)]
        double? SwMax { get; }

        [Category("Derived Dimensions")]
        [Description("Design distance from the outer face of the flange to the intersection of the web and fillet, length units."), DisplayName("kdes"), Units(ETUnit.LENGTH_SMALL_UNIT)]
        double Kdes { get; }
    }
}
