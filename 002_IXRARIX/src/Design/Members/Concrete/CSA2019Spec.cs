using System;

namespace IXRARIX.Design.Members.Concrete
{
    /// <summary>
    /// CSA A23.3-19 axial limit used by the section analysis. CSA factors the materials instead of
    /// the resistance: phi_c = 0.65 on concrete and phi_s = 0.85 on reinforcement (8.4.2, 8.4.3).
    /// Units are kips, inches and ksi; the clause formulas in MPa and mm are converted here.
    /// </summary>
    public class CSA2019Spec
    {
        public const double PhiC = 0.65;
        public const double PhiS = 0.85;

        private const double MPA_PER_KSI = 6.894757;
        private const double MM_PER_INCH = 25.4;

        /// <summary>
        /// Only instance. The constructor is private, so callers always go through this field.
        /// </summary>
        public static readonly CSA2019Spec Instance = new CSA2019Spec();

        private CSA2019Spec()
        {
        }

        /// <summary>
        /// 10.10.4: Pr,max = 0.90 Pro for spirals, and (0.2 + 0.002 h) Pro, at most 0.80 Pro, for
        /// ties and other transverse steel, where h is the least column dimension in mm and
        /// Pro = alpha1 phi_c f'c (Ag - Ast) + phi_s fy Ast (10.10.4), alpha1 = 0.85 - 0.0015 f'c
        /// (MPa), at least 0.67 (10.1.7).
        /// </summary>
        /// <param name="fpc">Concrete strength f'c.</param>
        /// <param name="aGross">Gross area Ag.</param>
        /// <param name="aSteel">Longitudinal steel area Ast.</param>
        /// <param name="steelAsFy">Sum of bar area times bar fy.</param>
        /// <param name="minDimension">Least dimension of the section, h.</param>
        public double PhiPn(double fpc, double aGross, double aSteel, double steelAsFy,
            ConfinementReinfType transverseType, double minDimension)
        {
            double alpha1 = Math.Max(0.67, 0.85 - 0.0015 * fpc * MPA_PER_KSI);
            double pro = alpha1 * PhiC * fpc * (aGross - aSteel) + PhiS * steelAsFy;
            double factor = transverseType == ConfinementReinfType.Spiral
                ? 0.90
                : Math.Min(0.80, 0.2 + 0.002 * minDimension * MM_PER_INCH);
            return factor * pro;
        }
    }
}
