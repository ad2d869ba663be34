using System.ComponentModel;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;
using IXRARIX.Data.Materials;

namespace IXRARIX.UI.Dialogs.Materials
{
    /// <summary>
    /// A material the user defines, of the same kind as the one it starts from: its name, modulus
    /// and strength (f'c for concrete, Fy for steel), typed in stress units and kept in ksi.
    /// </summary>
    [DisplayName("Custom Material")]
    public class UICustomMaterial : UIObject
    {
        private readonly bool mIsConcrete;

        public UICustomMaterial(BaseMaterial start)
        {
            mIsConcrete = start is Concrete;
            Name = start.ShortName + " (Custom)";
            E = start.E;
            Strength = start.Strength;
        }

        [Category("Material")]
        [Description("The kind of material.")]
        public string Type => mIsConcrete ? "Concrete" : "Steel";

        [Category("Material")]
        [Description("The name the material is shown by.")]
        public string Name { get; set; }

        [Category("Material")]
        [DisplayName("Modulus of Elasticity")]
        [Description("Young's modulus E.")]
        [Units(ETUnit.STRESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
        public double E { get; set; }

        [Category("Material")]
        [Units(ETUnit.STRESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
        public double Strength { get; set; }

        public override string DisplayName(string propertyName)
        {
            if (propertyName == nameof(Strength))
            {
                return mIsConcrete ? "f'c" : "Fy";
            }
            return base.DisplayName(propertyName);
        }

        public override string Description(string propertyName)
        {
            if (propertyName == nameof(Strength))
            {
                return mIsConcrete ? "Specified compressive strength." : "Yield strength.";
            }
            return base.Description(propertyName);
        }

        /// <summary>
        /// The material as defined, kept under the "Custom" part of the library's paths.
        /// </summary>
        public BaseMaterial ToMaterial()
        {
            string path = @"Custom\" + Type + @"\" + Name;
            return mIsConcrete ? new Concrete(path, Name, E, Strength) : (BaseMaterial)new Steel(path, Name, E, Strength);
        }

        public override string IsValid()
        {
            return ToMaterial().IsValid();
        }
    }
}
