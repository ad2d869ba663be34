using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Units;
using System.ComponentModel;

namespace IXRARIX.Data.Shapes
{
    /// <summary>
    /// Describes a zee section by flange thickness, web thickness, single flange width and the
    /// derived kdes. The first three must be positive, and kdes has no range constraint.
    /// </summary>
    public interface IZee : ICrossSectionProperties, IAnalysisBlob
    {
        /// <summary>
        /// One thickness serves both the top and bottom flanges, so they cannot differ.
        /// </summary>
        [Category("Dimensions")]
        [Description("Thickness of the top and bottom flanges, length units."), DisplayName("Flange Thickness"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE), Abbreviation("tf")]
        double FlangeThickness { get; }

        [Category("Dimensions")]
        [Description("Thickness of the web, length units."), DisplayName("Web Thickness"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE), Abbreviation("tw")]
        double WebThickness { get; }

        /// <summary>
        /// Width covers a single flange only, not the whole section.
        /// </summary>
        [Category("Dimensions")]
        [Description("Length of one flange, length units."), DisplayName("Flange Width"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE), Abbreviation("bf")]
        double FlangeWidth { get; }

        /// <summary>
        /// Kdes is the same design distance as on ITee and I_IShape.
        /// </summary>
        [Category("Derived Dimensions")]
        [Description("Design distance from the outer face of the flange to the intersection of the web and fillet, length units."), DisplayName("kdes"), Units(ETUnit.LENGTH_SMALL_UNIT)]
        double Kdes { get; }
    }
}
