/*
 * Declares a tee's average flange and web thicknesses and its design k distance. The thicknesses
 * are constrained positive, and kdes carries no unit range.
 */
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Units;
using System.ComponentModel;

namespace IXRARIX.Data.Shapes
{
    public interface ITee : ICrossSectionProperties, IAnalysisBlob
    {
        [Category("Dimensions")]
        [Description("Average thickness of the flange, length units."), DisplayName("Flange Thickness"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE), Abbreviation("tf")]
        double FlangeThickness { get; }

        [Category("Dimensions")]
        [Description("Average thickness of the web, length units."), DisplayName("Web Thickness"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE), Abbreviation("tw")]
        double WebThickness { get; }

        /// <summary>
        /// Kdes is measured from the flange's outer face to the end of the web fillet. Its Derived
        /// Dimensions category marks it as computed rather than entered.
        /// </summary>
        [Category("Derived Dimensions")]
        [Description("Design distance from the outer face of the flange to the intersection of the web and fillet, length units."), DisplayName("kdes"), Units(ETUnit.LENGTH_SMALL_UNIT)]
        double Kdes { get; }
    }
}
