namespace IXRARIX.Data.Materials
{
    /// <summary>
    /// Concrete, known by its specified compressive strength f'c. Its stress-strain curve is set by
    /// the project criteria (strain at peak, ultimate strain, peak stress factor).
    /// </summary>
    public class Concrete : BaseMaterial
    {
        private readonly double mFc;

        /// <summary>
        /// Normal-weight 4 ksi concrete, used when the library has no concrete to offer.
        /// Ec = 57000 √f'c psi (ACI 318-19 19.2.2.1(b)) = 3605 ksi.
        /// </summary>
        public static readonly Concrete Default = new Concrete(@"IXRARIX\Concrete\Concrete (F'c = 4 ksi)", "4 ksi Concrete", 3605.0, 4.0);

        public Concrete(string path, string shortName, double e, double fc)
            : base(path, shortName, e)
        {
            mFc = fc;
        }

        /// <summary>
        /// Specified compressive strength f'c.
        /// </summary>
        public double Fc => mFc;

        public override double Strength => mFc;
    }
}
