using System.Linq;
using IXRARIX.Data.Materials;
using IXRARIX.Data.Shapes.Database;
using IXRARIX.Design.Members.Concrete;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Data
{
    public class MaterialsTests
    {
        /// <summary>
        /// The library the program loads at start holds the concrete a new model takes and a steel
        /// for the default material of every bar in the shape library.
        /// </summary>
        [Fact]
        public void LibraryHoldsTheModelConcreteAndEveryBarsSteel()
        {
            Assert.Empty(MaterialDatabase.LoadDatabase());

            var concrete = Assert.IsType<Concrete>(MaterialDatabase.DB.MaterialFromPath("IXRARIX\\Concrete\\Concrete (F'c = 4 ksi)"));
            Assert.Equal(4.0, concrete.Fc);
            Assert.All(System.Enum.GetValues(typeof(RebarSize)).Cast<RebarSize>(), size =>
                Assert.IsType<Steel>(MaterialDatabase.DB.MaterialFromShortName(
                    ShapeDatabase.DB.FindShape(Rebar.RebarSizeName(size)).DefaultMaterial)));
        }
    }
}
