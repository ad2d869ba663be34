namespace IXRARIX.Data.Materials
{
    /// <summary>
    /// Reinforcing steel. The analysis takes it as elastic-perfectly plastic: stress E × strain,
    /// limited to ±Fy.
    /// </summary>
    public class Steel : BaseMaterial
    {
        private readonly double mFy;

        /// <summary>
        /// ASTM A615 Grade 60, used when the library has no steel to offer.
        /// </summary>
        public static readonly Steel Default = new Steel(@"IXRARIX\Steel\ASTM A615 Grade 60", "A615 Gr 60", 29000.0, 60.0);

        public Steel(string path, string shortName, double e, double fy)
            : base(path, shortName, e)
        {
            mFy = fy;
        }

        /// <summary>
        /// Yield strength.
        /// </summary>
        public double Fy => mFy;

        public override double Strength => mFy;
    }
}
