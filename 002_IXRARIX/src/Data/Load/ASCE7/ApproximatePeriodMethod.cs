/*
 * Three building-period records derive from Period, and each passes a fixed PeriodCalculation
 * equation identifier and a caller-supplied period ta to the base constructor. Each class stores
 * the inputs of its equation in read-only fields, set once in the constructor and exposed through
 * getter-only properties. The ComponentModel and Units attributes attach display names,
 * descriptions, categories and units to those properties. No class computes or validates anything.
 */
using System.ComponentModel;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Units;

namespace IXRARIX.Data.Load.ASCE7
{
    /// <summary>
    /// All three classes carry this same display name. At class level, only the equation identifier
    /// passed to the base tells them apart.
    /// </summary>
    [DisplayName("Building Period")]
    public class ApproximatePeriodMethod : Period
    {
        private readonly double m_ct;
        private readonly double m_hn;
        private readonly double m_x;

        /// <summary>
        /// ta is handed to the base unchanged. ct, hn and x are only stored, so nothing checks that
        /// ta agrees with them.
        /// </summary>
        public ApproximatePeriodMethod(double ta, double ct, double hn, double x)
            : base(PeriodCalculation.Eqn_12_8_7, ta)
        {
            this.m_ct = ct;
            this.m_hn = hn;
            this.m_x = x;
        }

        [Units(ETUnit.UNITLESS_UNIT)]
        [DisplayName("CT")]
        [Description("The building period coefficient.")]
        [Category("Details")]
        public double Ct
        {
            get { return m_ct; }
        }

        [Units(ETUnit.LENGTH_LARGE_UNIT)]
        [Category("Details")]
        [Description("The total height of the structure.")]
        [DisplayName("Structure Height, hn")]
        public double Hn
        {
            get { return m_hn; }
        }

        /// <summary>
        /// The property name differs from its field and from the shown name "x".
        /// </summary>
        [Units(ETUnit.UNITLESS_UNIT)]
        [Category("Details")]
        [Description("The building period exponent value.")]
        [DisplayName("x")]
        public double CTExponent
        {
            get { return m_x; }
        }
    }

    [DisplayName("Building Period")]
    public class MomentFramePeriodMethod : Period
    {
        private readonly int m_n;

        /// <summary>
        /// The story count is stored as given, with no check for zero or negative values.
        /// </summary>
        public MomentFramePeriodMethod(double ta, int n)
            : base(PeriodCalculation.Eqn_12_8_8, ta)
        {
            this.m_n = n;
        }    

        [Description("The total number of stories in the structure.")]
        [Category("Details")]
        [DisplayName("Number of stories")]
        public int N
        {
            get { return m_n; }
        }
    }

    [DisplayName("Building Period")]
    public class ShearWallPeriodMethod : Period
    {
        private readonly double m_cw;
        private readonly double m_hn;

        /// <summary>
        /// As with the other classes, ta is not derived from cw and hn here, only recorded beside
        /// them.
        /// </summary>
        public ShearWallPeriodMethod(double ta, double cw, double hn)
            : base(PeriodCalculation.Eqn_12_8_9, ta)
        {
            this.m_cw = cw;
            this.m_hn = hn;
        }

        [Units(ETUnit.UNITLESS_UNIT)]
        [Description("The building period coefficient.")]
        [DisplayName("Cw")]
        [Category("Details")]
        public double Cw
        {
            get { return this.m_cw; }
        }

        [Units(ETUnit.LENGTH_LARGE_UNIT)]
        [Description("The total height of the structure.")]
        [DisplayName("Structure Height, hn")]
        [Category("Details")]
        public double Hn
        {
            get { return this.m_hn;}
        }
    }
}
