using System.Collections.Generic;
using IXRARIX.Core.Interfaces;

namespace IXRARIX.UI.Framework
{
    /// <summary>
    /// A dimension drawn between two model points, set off from them in a direction. Every
    /// dimension line made since the last ClearCurrentLines is one of the CurrentLines, so a new
    /// one can be moved clear of those it would overlap.
    /// </summary>
    public class DimensionLine
    {
        private static readonly List<DimensionLine> sCurrentLines = new List<DimensionLine>();

        public DimensionLine(IPoint3D start, IPoint3D end, IXRARIX.Core.Geometry.Vector3D direction)
        {
            Start = start;
            End = end;
            Direction = direction;
            sCurrentLines.Add(this);
        }

        public IPoint3D Start { get; }

        public IPoint3D End { get; }

        /// <summary>
        /// Which side of the measured points the dimension is drawn on.
        /// </summary>
        public IXRARIX.Core.Geometry.Vector3D Direction { get; }

        public static IEnumerable<DimensionLine> CurrentLines => sCurrentLines;

        /// <summary>
        /// Forgets the lines drawn before, when the dimensions are drawn again.
        /// </summary>
        public static void ClearCurrentLines()
        {
            sCurrentLines.Clear();
        }
    }
}
