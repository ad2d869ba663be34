/*
 * Supplies candidate sections for a member search, with progress reporting and cancellation. It
 * also offers validation, binary writing and a size-constraint override.
 */
using System.Threading;
using IXRARIX.Data.Shapes;
using BinaryWriter = System.IO.BinaryWriter;
using IXRARIX.Core.Utility;
using System.Collections.Generic;

namespace IXRARIX.Design.Members
{
    public interface ISectionSearchParameters
    {
        IEnumerable<ISection> Options( TaskProgress progress, CancellationToken cancel );

        string IsValid();
        void Write( BinaryWriter stream );

        /// <summary>
        /// Size constraint placed over the member.
        /// </summary>
        SizeConstraint SizeConstraintOverride { get; }
        /// <summary>
        /// With returns parameters that carry the given constraint, so callers should keep the
        /// result.
        /// </summary>
        ISectionSearchParameters With( SizeConstraint constraint );
    }
}
