using IXRARIX.Core.Engineering.Integration;
using IXRARIX.Core.Geometry;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Core
{
    public class TriangleIntegrationTests
    {
        // Right triangle with legs b = 4 along X and h = 3 along Y: ∫x² dA = b³h/12 = 16,
        // ∫y² dA = bh³/12 = 9, ∫xy dA = b²h²/24 = 6.
        private static readonly Point3D[] Triangle = { new Point3D(0, 0), new Point3D(4, 0), new Point3D(0, 3) };

        [Fact]
        public void SecondMomentsOfArea()
        {
            Assert.Equal(16.0, TriangleIntegration.Integrate_X2Phi(1, 1, 1, Triangle, null, 0), 9);
            Assert.Equal(9.0, TriangleIntegration.Integrate_Y2Phi(1, 1, 1, Triangle, null, 0), 9);
        }

        [Fact]
        public void ProductOfCoordinates()
        {
            // As AlternateAnalysis does: phi is the y field, weighted by the x field, with J = Jacobian / 6.
            double J = TriangleIntegration.Jacobian(Triangle) / 6;
            double phi0 = TriangleIntegration.Phi0(0, 0, 3);
            double phi1 = TriangleIntegration.Phi1(0, 0, 3);
            double phi2 = TriangleIntegration.Phi2(0, 0, 3);
            double[] x = TriangleIntegration.xAt(0, 4, 0);

            Assert.Equal(6.0, TriangleIntegration.Integrate(phi0, phi1, phi2, x[0], x[1], x[2], J), 9);
            Assert.Equal(6.0, TriangleIntegration.Integrate(1, 0, 0, J), 9);
        }
    }
}
