/*
 * Gives a spandrel cross-section its average flange and web thicknesses. Both are positive small
 * lengths, abbreviated tf and tw.
 */
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Units;
using System.ComponentModel;

namespace IXRARIX.Data.Shapes
{
    public interface ISpandrel : ICrossSectionProperties, IAnalysisBlob
    {
        /// <summary>
        /// "Average" allows for a varying thickness that is reduced to one value.
        /// </summary>
        [Category("Dimensions")]
        [Description("Average thickness of the flange, length units."), DisplayName("Flange Thickness"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE), Abbreviation("tf")]
        double FlangeThickness { get; }

        [Category("Dimensions")]
        [Description("Average thickness of the web, length units."), DisplayName("Web Thickness"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE), Abbreviation("tw")]
        double WebThickness { get; }
    }
}
