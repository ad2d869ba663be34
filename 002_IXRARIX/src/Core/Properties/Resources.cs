namespace IXRARIX.Core.Properties
{
    /// <summary>
    /// The framework's own message texts.
    /// </summary>
    public static class Resources
    {
        /// <summary>
        /// For a switch that meets an enum value it has no case for; {0} is the enum's name.
        /// </summary>
        public static string AddedANewEnumValue => "A value was added to {0} that is not handled here.";
    }
}
