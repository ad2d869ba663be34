using IXRARIX.ConcreteSection.Data.Analysis;
using IXRARIX.Design.Members.Concrete;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Data
{
    public class LoadsAndSpecsTests
    {
        // A 12 x 12 in column, f'c 4 ksi, four #8 bars (3.16 in²) of Grade 60, Es 29000 ksi.
        private const double Ey = 60.0 / 29000.0;

        /// <summary>
        /// ACI 318-19 Table 21.2.2 as the analysis applies it to each interaction point (steel strain
        /// negative in tension), and the 22.4.2.1 cap 0.65 × 0.80 × Po.
        /// </summary>
        [Fact]
        public void AciPhiFollowsTheNetTensileStrain()
        {
            var spec = new ACISpec(Ey, 4.0, 144.0, 3.16, 3.16 * 60.0, ConfinementReinfType.Ties, 12.0);

            Assert.Equal(0.90, spec.StrainPhi(-0.010), 6);
            Assert.Equal(0.775, spec.StrainPhi(-(Ey + 0.0015)), 6);
            Assert.Equal(0.65, spec.StrainPhi(-0.001), 6);
            Assert.Equal(0.65 * 0.80 * (0.85 * 4.0 * (144.0 - 3.16) + 3.16 * 60.0), spec.CapAxial(null, null, null), 6);
        }

        /// <summary>
        /// CSA A23.3-19 factors the materials (phi_c 0.65, phi_s 0.85), not the strain; a 10 in
        /// (254 mm) tied column is capped at (0.2 + 0.002 h) Pro.
        /// </summary>
        [Fact]
        public void CsaFactorsTheMaterialsAndCapsThinTiedColumns()
        {
            var spec = new CSASpec(4.0, 100.0, 3.16, 3.16 * 60.0, ConfinementReinfType.Ties, 10.0);

            Assert.Equal(1.0, spec.StrainPhi(-0.010));
            Assert.Equal(1.0, spec.StrainPhi(-(Ey + 0.0015)));
            Assert.Equal(1.0, spec.StrainPhi(-0.001));
            Assert.Equal(0.65, spec.ConcreteFactor);
            Assert.Equal(0.85, spec.SteelFyFactor);
            Assert.Equal(258.2504, spec.CapAxial(null, null, null), 3);
        }
    }
}
