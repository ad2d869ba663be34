using System.ComponentModel;
using System.Linq;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;
using IXRARIX.UI.Inspector;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.UI
{
    public class InspectorRulesTests
    {
        private class UIBar : UIObject
        {
            [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
            public double Diameter { get; set; } = 1;

            [Browsable(false)]
            public int Tag { get; set; }

            [BooleanText("Yes", "No")]
            public bool IsHole { get; set; }

            public double Spacing { get; set; }

            public UICover Cover { get; } = new UICover();

            // The object hides spacing from the inspector while the bar is a hole.
            public override bool Visible(string propertyName, string categoryName) =>
                !(propertyName == nameof(Spacing) && IsHole) && base.Visible(propertyName, categoryName);
        }

        private class UICover : UIObject
        {
            public double Clear { get; set; }
        }

        private static IXRARIXPropertyInfo Row(Inspector inspector, string id) => inspector.Items.Single(i => i.ID == id);

        // Browsable(false) and the object's own Visible rule hide rows; UIObject's members are never rows;
        // a part that is itself a UIObject shows its own rows.
        [Fact]
        public void InspectorShowsTheVisiblePropertiesOfTheObject()
        {
            var inspector = new SingleInspector<UIBar>(new UIBar { IsHole = true });

            Assert.Equal(new[] { "Clear", "Diameter", "IsHole" }, inspector.Items.Select(i => i.ID).OrderBy(id => id));
            Assert.Equal("Yes", Row(inspector, "IsHole").DisplayBoolean());
        }

        // "254 mm" typed into a length row arrives in the base unit (inches), whatever the display unit.
        [Fact]
        public void TypedValueIsWrittenInBaseUnits()
        {
            var inspector = new SingleInspector<UIBar>();

            Assert.Null(inspector.SetValue(Row(inspector, "Diameter"), "254 mm"));
            Assert.Equal(10.0, inspector.Single.Diameter, 9);
        }

        // The Units range refuses a negative length: the error comes back and the value stays.
        [Fact]
        public void ValueOutsideTheUnitsRangeIsRefused()
        {
            var inspector = new SingleInspector<UIBar>();

            Assert.Equal("Diameter must be greater than zero.", inspector.SetValue(Row(inspector, "Diameter"), "-2 in"));
            Assert.Equal(1.0, inspector.Single.Diameter);
        }

        // With two objects a row shows a value only where both agree, and an edit goes to both.
        private class TwoBars : Inspector
        {
            public readonly UIBar A = new UIBar { Spacing = 3 }, B = new UIBar { Spacing = 4 };
            protected override System.Collections.Generic.IEnumerable<UIObject> Objects => new[] { A, B };
        }

        [Fact]
        public void SeveralObjectsShareRowsAndEdits()
        {
            var inspector = new TwoBars();

            Assert.Equal("", Row(inspector, "Spacing").GetValue());
            Assert.Null(inspector.SetValue(Row(inspector, "Spacing"), "6"));
            Assert.Equal(6.0, inspector.A.Spacing);
            Assert.Equal(6.0, inspector.B.Spacing);
        }
    }
}
