namespace IXRARIX.Data.Materials
{
    /// <summary>
    /// A library material. Stresses and moduli are in ksi. Materials don't change once made, so
    /// they are shared freely.
    /// </summary>
    public abstract class BaseMaterial : IXRARIX.Core.Mesher.IMeshMaterial
    {
        private readonly string mPath;
        private readonly string mShortName;
        private readonly double mE;

        /// <param name="path">Library path, e.g. "IXRARIX\Steel\ASTM A615 Grade 60".</param>
        /// <param name="shortName">Name shown in tables and grids, e.g. "A615 Gr 60".</param>
        /// <param name="e">Modulus of elasticity.</param>
        protected BaseMaterial(string path, string shortName, double e)
        {
            mPath = path;
            mShortName = shortName;
            mE = e;
        }

        public string Path => mPath;
        public string ShortName => mShortName;
        public double E => mE;

        /// <summary>
        /// The strength the material is known by: f'c for concrete, Fy for steel.
        /// </summary>
        public abstract double Strength { get; }

        /// <summary>
        /// Null when valid, else the message.
        /// </summary>
        public string IsValid()
        {
            if (string.IsNullOrWhiteSpace(mShortName)) return "A material needs a name.";
            if (mE <= 0) return ShortName + ": the modulus of elasticity must be positive.";
            if (Strength <= 0) return ShortName + ": the strength must be positive.";
            return null;
        }
    }
}
