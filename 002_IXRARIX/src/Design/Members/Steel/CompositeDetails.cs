/*
 * Holds composite-design results for a member: a value named Itr and two stud connections, each a
 * horizontal shear and a stud count, where a null partial connection means partial composite is
 * not allowed. Envelope combines two results by taking the minimum Itr and, field by field, the
 * maximum shear and stud count.
 */
using System;

namespace IXRARIX.Design.Members.Steel
{
    public partial class CompositeDetails
    {
        public partial class Connection
        {
            public double HorizontalShear { get;  }

            public int StudsRequired { get;  }

            public Connection (double horizontalShear, int studsRequired)
            {
                HorizontalShear = horizontalShear;
                StudsRequired = studsRequired;
            }
        }

        public double Itr { get; }

        public Connection FullyComposite { get; }

        public Connection PartiallyComposite { get; }

        public bool PartialCompositeAllowed => PartiallyComposite != null;

        public CompositeDetails (double itr, Connection fullyComposite, Connection partiallyComposite)
        {
            Itr = itr;
            FullyComposite = fullyComposite;
            PartiallyComposite = partiallyComposite;
        }

        public static CompositeDetails Envelope (CompositeDetails a, CompositeDetails b)
        {
            // A null input counts as absent rather than governing, so one null side returns the
            // other object itself, not a copy.
            if (a == null && b == null) return null;
            if (a == null) return b;
            if (b == null) return a;

            var fullyComposite = Envelope(a.FullyComposite, b.FullyComposite);
            var itr = Math.Min(a.Itr, b.Itr);
            var partiallyComposite = Envelope(a.PartiallyComposite, b.PartiallyComposite);

            return new CompositeDetails(itr, fullyComposite, partiallyComposite);
        }

        private static Connection Envelope (Connection a, Connection b)
        {
            // If either side lacks a connection the result has none, so partial composite stays
            // allowed only when both inputs allow it. Example: shears 100 and 120 with studs 10
            // and 8 give 120 and 10, each maximum taken independently.
            return (a == null || b == null) ? null : new Connection(
                Math.Max(a.HorizontalShear, b.HorizontalShear),
                Math.Max(a.StudsRequired, b.StudsRequired));

        }
    }
}
