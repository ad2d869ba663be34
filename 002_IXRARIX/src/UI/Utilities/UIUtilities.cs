using IXRARIX.Core.Units.Support;

namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// Display settings the ribbon changes.
    /// </summary>
    public static class UIUtilities
    {
        /// <summary>
        /// Shows one more decimal for every physical quantity; after the last extra decimal it goes
        /// back to each unit's own number of decimals.
        /// </summary>
        public static void IncrementDecimals()
        {
            DisplayPrecision.ExtraDecimals = (DisplayPrecision.ExtraDecimals + 1) % (DisplayPrecision.MaximumExtraDecimals + 1);
        }
    }
}
