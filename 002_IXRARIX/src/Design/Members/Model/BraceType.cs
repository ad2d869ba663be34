namespace IXRARIX.Design.Members.Model
{
    /// <summary>
    /// Explicit values.
    /// </summary>
    public enum BraceType
    {
        Unbraced = 0,
        /// <summary>
        /// Distance measured between braces.
        /// </summary>
        Specified = 1, // Measured Distance Between braces
        /// <summary>
        /// Fraction of member length, so 0.5 braces at the midspan.
        /// </summary>
        Fraction = 2, // Fraction of the measured member length.
        Continuous = 3,

        /// <summary>
        /// Length of Member Assumed To Be Braced By Analysis Node That Coincides With Internal Point In Brace (No User Input Necessary)
        /// </summary>
        MidPoint = 4,
        /// <summary>
        /// Length of Member Assumed To Be Braced By Analysis Node That Coincides With Internal Point In Brace (No User Input Necessary)
        /// </summary>
        ThirdPoint = 5,
        /// <summary>
        /// Length of Member Assumed To Be Braced By Analysis Node That Coincides With Internal Point In Brace (No User Input Necessary)
        /// </summary>
        QuarterPoint = 6,

        /// <summary>
        /// Discover the observed due to nodes inolved in the design member.
        /// </summary>
        InteriorNode = 7,
    }
}
