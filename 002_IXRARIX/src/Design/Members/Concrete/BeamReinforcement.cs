using System.Collections.Immutable;

namespace IXRARIX.Design.Members.Concrete
{
    /// <summary>
    /// The bar sets of a beam section by location. Each With gives a new value; a location never
    /// set has no bars.
    /// </summary>
    public class BeamReinforcement
    {
        private readonly ImmutableDictionary<BeamBarLocation, RebarSet> mSets;

        public static readonly BeamReinforcement Empty = new BeamReinforcement(ImmutableDictionary<BeamBarLocation, RebarSet>.Empty);

        private BeamReinforcement(ImmutableDictionary<BeamBarLocation, RebarSet> sets)
        {
            mSets = sets;
        }

        public BeamReinforcement With(BeamBarLocation location, int count, RebarSize size)
        {
            return new BeamReinforcement(mSets.SetItem(location, new RebarSet(count, size)));
        }

        public RebarSet BarSet(BeamBarLocation location)
        {
            return mSets.TryGetValue(location, out RebarSet set) ? set : new RebarSet(0, RebarSize.REBAR_3);
        }
    }
}
