namespace IXRARIX.Design.Members.Model
{
    /// <summary>
    /// Where Brace measurement applies.  For strong axis its the strong axis spacing of braces, for weak its the interval between braces.
    /// </summary>
    public enum BraceLocation
    {
        /// <summary>
        /// Strong axis spacing.
        /// </summary>
        TopLateral,  // Strong Axis
        BottomLateral, // Strong Axis
        /// <summary>
        /// The comment marks this as weak axis.
        /// </summary>
        Strong       // Weak Axis
    }
}
