using IXRARIX.Core.Utility;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Core
{
    public class DoubleUtilityTests
    {
        // As the analysis finds a neutral axis depth: the depth where the stress block force
        // 0.85 f'c b d (f'c 4 ksi, b 12 in) balances 100 kips, to 0.0001 in.
        [Fact]
        public void IntervalHalvingFindsNeutralAxisDepthWithinTolerance()
        {
            double depth = DoubleUtility.IntervalHalving(-10, 10, d => 0.85 * 4 * 12 * d - 100, 0.0001);

            Assert.True(DoubleUtility.EqualsWithTolerance(100 / (0.85 * 4 * 12), depth, 0.0001));
        }
    }
}
