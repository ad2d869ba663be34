using System.Collections.Generic;
using IXRARIX.Core.Interfaces;


namespace IXRARIX.Data.TwoD
{
    /// <summary>
    /// An idealized view of the Area concept that non-shell programs can also use.
    /// </summary>
    public interface IArea
    {
        /// <summary>
        /// Selection state, exposed so that callers outside shell analysis can use it.
        /// </summary>
        bool IsSelected { get; }
        IPolygon3D OutsideBoundary { get; }
        /// <summary>
        /// Replaces the boundary vertices.
        /// </summary>
        void PrivateProjectModifyBoundary( IReadOnlyList<IVertex> list );
        /// <summary>
        /// Returns an error message describing what is invalid.
        /// </summary>
        string IsValid();
        bool UsesVertex( IVertex v );
    }
}
