using System.Windows;
using IXRARIX.Core.Interfaces;

namespace IXRARIX.UI.Dialogs
{
    /// <summary>
    /// Asks about which point, by what angle (radians) and what to rotate.
    /// </summary>
    public class RotateDialog : InspectorDialog
    {
        private readonly RotateData mData;

        public RotateDialog(Window owner)
            : this(owner, new RotateData())
        {
        }

        private RotateDialog(Window owner, RotateData data)
            : base("Rotate Model", owner, data)
        {
            mData = data;
        }

        public IPoint3D AboutPoint => mData.AboutPoint;

        public double Angle => mData.Angle;

        public bool OnlySelected => mData.OnlySelected;
    }
}
