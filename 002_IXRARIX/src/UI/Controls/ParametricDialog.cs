using IXRARIX.Data.Shapes.Parametric;
using IXRARIX.UI.Dialogs;

namespace IXRARIX.UI.Controls
{
    /// <summary>
    /// Edits a parametric shape: its kind and dimensions.
    /// </summary>
    public static class ParametricDialog
    {
        /// <summary>
        /// The shape as edited, or null when the dialog was cancelled.
        /// </summary>
        public static BaseParametricShape ShowShapeDialog(BaseParametricShape shape)
        {
            var data = new UIParametricShape(shape, true);
            var dialog = new InspectorDialog("Parametric Shape", null, data);
            return dialog.ShowDialog() == true ? data.Shape : null;
        }
    }
}
