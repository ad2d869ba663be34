using System;
using System.Collections.Generic;
using IXRARIX.Core.Utility;

namespace IXRARIX.ConcreteSection.Data.Results {
    /// <summary>
    /// <para>Represents a diagram of the ultimate capacity of the section for axial and bending moment combinations.</para>
    /// <para>The Diagram type tells what information is being provided by this diagram.</para>
    /// <para>The data is held in a matrix. Each row holds one quantity for every point on the curve.</para>
    /// <para>the rows are:</para>
    /// <para>
    /// 0 X values
    /// 1 Y values
    /// 2 Strain.
    /// 3 Phi
    /// 4 Alpha
    /// 5 Delta
    /// </para>
    /// </summary>
    public class InteractionDiagram : IDiagram {
        private readonly Matrix mData;
        private readonly double mOffset;
        private readonly DiagramType mType;

        /// <summary>
        /// The six arrays become the rows in the order listed, so x is row 0 and delta row 5, which
        /// the getters below rely on. All six must be non-null and have the same length as x, or
        /// the Matrix constructor throws.
        /// </summary>
        public InteractionDiagram( DiagramType type, double offset, double[] x, double[] y, double[] strain, double[] phi, double[] alpha, double[] delta ) {
            mType = type;
            mOffset = offset;
            var s = new[] { x, y, strain, phi, alpha, delta };
            mData = new Matrix( s );
        }

        #region IDiagram Members

        public double Offset { get { return mOffset; } }

        public DiagramType Type { get { return mType; } }

        public IReadOnlyList<double> XValues { get { return mData.GetRow( 0 ); } }
        public IReadOnlyList<double> YValues { get { return mData.GetRow( 1 ); } }
        public IReadOnlyList<double> Strains { get { return mData.GetRow( 2 ); } }
        public IReadOnlyList<double> Phi { get { return mData.GetRow( 3 ); } }
        public IReadOnlyList<double> Alpha { get { return mData.GetRow( 4 ); } }
        public IReadOnlyList<double> Delta { get { return mData.GetRow( 5 ); } }

        /// <summary>
        /// Returns the point with the largest X value and the Y at that same point. Matrix rejects
        /// zero columns, so there is always at least one point.
        /// </summary>
        public (double X, double Y) MaxBalancePoint() {
            int i = XValues.MaxIndex();
            return (XValues[i], YValues[i]);
        }

        /// <summary>
        /// Returns the point with the smallest X value and the Y at that same point. Like the
        /// maximum, it never sees an empty row.
        /// </summary>
        public (double X, double Y) MinBalancePoint() {
            int i = XValues.MinIndex();
            return (XValues[i], YValues[i]);
        }

        #endregion

        #region Object Overrides

        public override bool Equals( object obj ) {
            return Equals( obj as InteractionDiagram );
        }

        /// <summary>
        /// Hashing the matrix keeps this in step with Equals, which compares only the matrix. So
        /// diagrams with different Type or Offset but the same data count as equal.
        /// </summary>
        public override int GetHashCode() {
            return mData.GetHashCode();
        }

        #endregion

        #region IEquatable Members

        /// <summary>
        /// Tests two diagrams for equality.
        /// </summary>
        /// <param name="other">The object to compare this object with.</param>
        /// <returns>
        /// True if the objects are the same; False otherwise.
        /// </returns>
        public bool Equals( InteractionDiagram other ) {
            if ( (object)other == null )
                return false;

            // This calls Matrix's == operator, which compares the values element by element
            // through DoubleUtility.Equals, not by reference.
            return mData == other.mData;
        }

        #endregion


        public static bool operator ==( InteractionDiagram a, InteractionDiagram b ) {
            // This catches the same instance and both null. The casts to object below avoid
            // calling this operator again.
            if ( ReferenceEquals( a, b ) )
                return true;

            if ( (object)a == null || (object)b == null )
                return false;

            return a.Equals( b );
        }

        public static bool operator !=( InteractionDiagram a, InteractionDiagram b ) {
            return !( a == b );
        }
    }
}
