/*
 * Extends a member check with composite geometry and composite details, passing the member ID and
 * check results straight to the base class.
 */
using IXRARIX.Design.Members.Results;
using IXRARIX.Core.Utility;

namespace IXRARIX.Design.Members.Steel {
    using Collections = System.Collections.Generic;

    public class CompositeMemberCheck : MemberCheck
    {
        public CompositeGeometry Geometry { get; }

        public CompositeDetails Details { get; }

        public CompositeMemberCheck (int memberID, Collections::IEnumerable<CheckResult> results, CompositeGeometry geometry, CompositeDetails details) : base(memberID, results)
        {
            // Geometry goes through Debugging.AssertObject before it is stored, while details get
            // no such check and may be null.
            Debugging.AssertObject(geometry, nameof(geometry));
            Geometry = geometry;
            Details = details;
        }
    }
}
