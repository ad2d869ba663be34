/*
 * Gives result view models a shared display rule: a property whose raw value is a ResultRange is
 * formatted by the range itself, using the format and significant figures set for that property.
 * Every other property falls back to UIObject's formatting.
 */
using IXRARIX.Core.Engineering.Results;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;

namespace IXRARIX.ConcreteSection.Management.ViewModels.Results
{
    public abstract class UIBaseResult : UIObject
    {
        public override string DisplayValue( string propertyName, bool showUnit )
        {
            var rr = GetRawValue( propertyName ) as ResultRange;
            if ( rr != null )
            {
                var propertyInfo = GetProperty( propertyName );
                GetFormat( propertyName, propertyInfo, out ETUnitFormat formatIndex, out int significantFigures );

                return rr.Show( formatIndex, significantFigures, ETShowUnit.SHOW_UNIT );
            }
            return base.DisplayValue( propertyName, showUnit );
        }
    }
}
