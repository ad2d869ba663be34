using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Data.Shapes.Parametric;
using IXRARIX.Design.Members.Concrete;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Data
{
    public class QuickShapeTests
    {
        /// <summary>
        /// The quick-add tee of the start screen (16 deep, 24 wide, 6 flange, 12 web): its plastic axis
        /// lies in the flange at 10.5, so Zx = 120 × 5.5 + 12 × 0.25 + 132 × 2.75 = 1026; nine #8 bars
        /// with 1.5 in cover and #3 stirrups need 12.75 in and don't fit the 12 in web, eight do.
        /// </summary>
        [Fact]
        public void QuickTeeChecksTheBottomBarsAgainstTheWeb()
        {
            var tee = new TeeShape(16, 24, 6, 12);
            BeamReinforcement bars(int bottom) => BeamReinforcement.Empty
                .With(BeamBarLocation.TopContinuous, 2, RebarSize.REBAR_6)
                .With(BeamBarLocation.BottomContinuous, bottom, RebarSize.REBAR_8);

            Assert.Equal(1026.0, tee.Zx, 6);
            Assert.Null(new QuickAngularShape(tee, bars(8), ConcreteBeamCover.Default, 0.375).Error);
            Assert.Equal("Bottom bars do not fit horizontally in the section.",
                new QuickAngularShape(tee, bars(9), ConcreteBeamCover.Default, 0.375).Error);
        }
    }
}
