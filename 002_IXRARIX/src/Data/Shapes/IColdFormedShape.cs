/*
 * A cold-formed shape that builds on IAnalysisBlob rather than ICrossSectionProperties. It has the
 * principal-axis properties plus its own width and depth, the name of its design file, and a
 * validity check.
 */
using System.ComponentModel;

namespace IXRARIX.Data.Shapes
{
    public interface IColdFormedShape : IAnalysisBlob
    {
        [Description( "Name of the .scl or .cfsl file containing this shape's cold formed design information." )]
        string CFSPath { get; }

        /// <summary>
        /// Returns a string rather than a bool, so the result carries text back to the caller.
        /// </summary>
        string IsValid();

        #region Dimensions
        [Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
        [Category( "Dimensions" ), DisplayName( "Width" ), Abbreviation( "b" ), Description( "Overall length in the X direction, length units." )]
        double Width { get; }

        [Core.Utility.Reflection.Units( Core.Units.ETUnit.LENGTH_SMALL_UNIT, Core.Units.ETUnitRange.POSITIVE_VALUE )]
        [Category( "Dimensions" ), DisplayName( "Depth" ), Abbreviation( "d" ), Description( "Overall length in the Y direction, length units." )]
        double Depth { get; }
        #endregion
    }
}
