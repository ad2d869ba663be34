using System.Collections.Generic;
using IXRARIX.Core.Units;
using IXRARIX.Data.Preferences;

namespace IXRARIX.Data.Grids
{
    /// <summary>
    /// The grids a project starts with: one rectangular grid at the default spacings, shown when
    /// the product-wide preference to show the default grid is on.
    /// </summary>
    public static class PrePopulatedGrids
    {
        private const int DEFAULT_DIVISIONS = 10;

        public static readonly PhysicalPreference DefaultXSpacing =
            new PhysicalPreference("Default Grid X Spacing", 12, ETUnit.LENGTH_SMALL_UNIT, 1e-6, 1e6);

        public static readonly PhysicalPreference DefaultYSpacing =
            new PhysicalPreference("Default Grid Y Spacing", 12, ETUnit.LENGTH_SMALL_UNIT, 1e-6, 1e6);

        public static List<RectangularGrid> Grids()
        {
            return new List<RectangularGrid>
            {
                new RectangularGrid("Grid 1", ProductWidePreferences.ShowDefaultGrid.BoolValue, DefaultXSpacing.DoubleValue, DefaultYSpacing.DoubleValue,
                                    DEFAULT_DIVISIONS, DEFAULT_DIVISIONS)
            };
        }
    }
}
