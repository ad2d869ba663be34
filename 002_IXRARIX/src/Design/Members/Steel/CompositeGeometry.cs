/*
 * Groups read-only metal-deck stud values: a deck reduction factor, RpFactor, nominal stud
 * capacity, and spacing limits.
 */
namespace IXRARIX.Design.Members.Steel
{
    public class CompositeGeometry
    {
        public double MetalDeckReductionFactor { get; }

        public double RpFactor { get; }

        public double NominalStudCapacity { get; }

        public double StudSpacingMin { get; }

        public double StudSpacingMax { get; }

        public double StudSpacingMinTransverse { get; }

    }
}
