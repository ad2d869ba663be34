namespace IXRARIX.Core.Units.Support
{
    /// <summary>
    /// Shared text for the commands that change how many decimals are shown.
    /// </summary>
    public static class DisplayPrecision
    {
        public const string PrecisionTooltip = "Show one more decimal place for the displayed values of physical quantities.";

        public const int MaximumExtraDecimals = 3;

        /// <summary>
        /// Decimals shown beyond each display unit's own, from 0 to MaximumExtraDecimals.
        /// </summary>
        public static int ExtraDecimals { get; set; }
    }
}
