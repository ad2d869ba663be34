/*
 * Adds the inside and outside corner fillet radii to IRectangularTube for rolled tubes. Both are
 * read-only small lengths that may be zero.
 */
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Units;
using System.ComponentModel;

namespace IXRARIX.Data.Shapes
{
    /// <summary>
    /// IRectangularTube already extends ICrossSectionProperties and IAnalysisBlob, so listing them
    /// again adds no members.
    /// </summary>
    public interface IRolledRectangularTube : IRectangularTube, ICrossSectionProperties, IAnalysisBlob
    {
        [Category("Dimensions")]
        [Description("Radius of the inside corner fillets, length units."), DisplayName("Inside Fillet, r1"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
        double InsideFillet { get; }

        [Category("Dimensions")]
        [Description("Radius of the outside corner fillets, length units."), DisplayName("Outside Fillet, r2"), Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
        double OutsideFillet { get; }
    }
}
