namespace IXRARIX.UI.Controls
{
    /// <summary>
    /// Hears a colour contour bar's brush change.
    /// </summary>
    public delegate void LinearGradientBrushChangedEventHandler(object sender, LinearGradientBrushChangedEventArgs e);
}
