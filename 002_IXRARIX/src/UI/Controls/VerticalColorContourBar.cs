using System.Windows.Media;

namespace IXRARIX.UI.Controls
{
    /// <summary>
    /// A colour contour bar standing upright, the smallest result at the bottom and the values to
    /// its right. Its brush change is raised as VerticalLinearGradientBrushChanged.
    /// </summary>
    public class VerticalColorContourBar : ColorContourBar
    {
        public event LinearGradientBrushChangedEventHandler VerticalLinearGradientBrushChanged;

        protected override bool IsVertical => true;

        protected override void OnGradientBrushChanged(LinearGradientBrush brush)
        {
            VerticalLinearGradientBrushChanged?.Invoke(this, new LinearGradientBrushChangedEventArgs(brush));
        }
    }
}
