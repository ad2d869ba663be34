/*
 * Declares the wall thickness, HSS torsional constant and two slenderness ratios for rectangular
 * tube shapes. All four are read-only, and each carries category, description, display name and
 * unit attributes for grouping and labelling.
 */
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Units;
using System.ComponentModel;

namespace IXRARIX.Data.Shapes
{
    public interface IRectangularTube : ICrossSectionProperties, IAnalysisBlob
    {
        /// <summary>
        /// Thickness is restricted to POSITIVE_VALUE, while the fillet radii on rolled shapes allow
        /// zero.
        /// </summary>
        [Category("Dimensions")]
        [Description("Thickness of the wall, length units."), DisplayName("Thickness"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE), Abbreviation("t")]
        double Thickness { get; }

        /// <summary>
        /// C is tagged with section modulus units because its description gives it in length cubed.
        /// </summary>
        [Category("Cross-Section Properties")]
        [Description("HSS torsional constant, relating to pure torsional shear stress (See AISC 360 H3), length^3 units."), DisplayName("C"), Units(ETUnit.SECTION_MODULUS_UNIT)]
        double C { get; }

        /// <summary>
        /// Both ratios are unitless and have no unit range, so no sign rule is attached.
        /// </summary>
        [Category("Cross-Section Properties")]
        [Description("Slenderness ratio for horizontal clear distance, unitless."), DisplayName("b/t"), Units(ETUnit.UNITLESS_UNIT)]
        double B_t { get; }

        [Category("Cross-Section Properties")]
        [Description("Slenderness ratio for vertical clear distance, unitless."), DisplayName("h/t"), Units(ETUnit.UNITLESS_UNIT)]
        double Ht_t { get; }
    }
}
