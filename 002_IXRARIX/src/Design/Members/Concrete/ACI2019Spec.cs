using System;

namespace IXRARIX.Design.Members.Concrete
{
    /// <summary>
    /// ACI 318-19 strength reduction rules used by the section analysis. Units are kips, inches
    /// and ksi; strains are unitless.
    /// </summary>
    public class ACI2019Spec
    {
        /// <summary>
        /// Only instance. The constructor is private, so callers always go through this field.
        /// </summary>
        public static readonly ACI2019Spec Instance = new ACI2019Spec();

        private ACI2019Spec()
        {
        }

        /// <summary>
        /// Table 21.2.2: phi from the net tensile strain. Compression-controlled (et at or below
        /// ey) gives 0.65 for ties and other transverse steel and 0.75 for spirals; tension-controlled
        /// (et at or beyond ey + 0.003) gives 0.90; between, phi is linear in et.
        /// Example: ties, ey = 0.00207, et = 0.00357 gives 0.65 + 0.25 × 0.0015 / 0.003 = 0.775.
        /// </summary>
        /// <param name="isSpiral">Spiral transverse reinforcement.</param>
        /// <param name="et">Net tensile strain in the extreme tension steel, positive for stretching.</param>
        /// <param name="ey">Yield strain of that steel, fy / Es.</param>
        public static double PhiFlexure(bool isSpiral, double et, double ey)
        {
            double phiCompression = isSpiral ? 0.75 : 0.65;
            double ratio = Math.Max(0.0, Math.Min(1.0, (et - ey) / 0.003));
            return phiCompression + (0.90 - phiCompression) * ratio;
        }

        /// <summary>
        /// 22.4.2.1 with Table 21.2.2: phi Pn,max = phi × 0.80 Po for ties (and other transverse
        /// steel) and phi × 0.85 Po for spirals, where Po = 0.85 f'c (Ag - Ast) + fy Ast (22.4.2.2).
        /// </summary>
        /// <param name="fpc">Concrete strength f'c.</param>
        /// <param name="aGross">Gross area Ag.</param>
        /// <param name="aSteel">Longitudinal steel area Ast.</param>
        /// <param name="steelAsFy">Sum of bar area times bar fy.</param>
        /// <param name="minDimension">Not used by ACI 318-19.</param>
        public double PhiPn(double fpc, double aGross, double aSteel, double steelAsFy,
            ConfinementReinfType transverseType, double minDimension)
        {
            bool isSpiral = transverseType == ConfinementReinfType.Spiral;
            double po = 0.85 * fpc * (aGross - aSteel) + steelAsFy;
            return (isSpiral ? 0.75 : 0.65) * (isSpiral ? 0.85 : 0.80) * po;
        }
    }
}
