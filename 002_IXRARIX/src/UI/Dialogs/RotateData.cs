using System.ComponentModel;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;

namespace IXRARIX.UI.Dialogs
{
    /// <summary>
    /// What the rotate dialog asks: the point to turn about, the angle (typed in degrees, kept in
    /// radians, counter-clockwise positive) and whether only the selected items turn.
    /// </summary>
    [DisplayName("Rotate")]
    public class RotateData : UIObject
    {
        [Category("Rotate")]
        [DisplayName("About X")]
        [Description("X coordinate of the point to rotate about.")]
        [Units(ETUnit.LENGTH_SMALL_UNIT)]
        public double X { get; set; }

        [Category("Rotate")]
        [DisplayName("About Y")]
        [Description("Y coordinate of the point to rotate about.")]
        [Units(ETUnit.LENGTH_SMALL_UNIT)]
        public double Y { get; set; }

        [Category("Rotate")]
        [Description("The angle to rotate by, counter-clockwise positive.")]
        [Units(ETUnit.ANGLE_UNIT, ETUnitRange.NOT_ZERO_VALUE)]
        public double Angle { get; set; }

        [Category("Rotate")]
        [DisplayName("Only Selected")]
        [Description("Rotate only the selected items rather than the entire model.")]
        [BooleanText("Yes", "No")]
        public bool OnlySelected { get; set; }

        [Browsable(false)]
        public IPoint3D AboutPoint => new Point3D(X, Y);

        public override string IsValid()
        {
            return Angle == 0 ? "Give an angle to rotate by." : null;
        }
    }
}
