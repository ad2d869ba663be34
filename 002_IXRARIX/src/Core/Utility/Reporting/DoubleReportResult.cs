using System.ComponentModel;
using System.Reflection;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility.Reflection;

namespace IXRARIX.Core.Utility.Reporting
{
    /// <summary>
    /// A double property of an object as a report result: the name comes from its DisplayName
    /// attribute, the description from its Description attribute and the unit from its Units
    /// attribute (unitless without one). The value is written in the display unit current when it
    /// is read.
    /// </summary>
    public class DoubleReportResult : ReportResult
    {
        private readonly double mValue;
        private readonly ETUnit mUnit;
        private readonly bool mShowUnit;

        public DoubleReportResult(PropertyInfo property, object owner, bool showUnit)
            : base(property.GetCustomAttribute<DisplayNameAttribute>()?.DisplayName ?? property.Name,
                   property.GetCustomAttribute<DescriptionAttribute>()?.Description ?? "")
        {
            mValue = (double)property.GetValue(owner);
            mUnit = property.GetCustomAttribute<UnitsAttribute>()?.Unit ?? ETUnit.UNITLESS_UNIT;
            mShowUnit = showUnit;
        }

        public override string Value =>
            Unit.show(mUnit, mValue, ETUnitFormat.NICE_UNIT, -1, mShowUnit ? ETShowUnit.SHOW_UNIT : ETShowUnit.NO_UNIT);
    }
}
