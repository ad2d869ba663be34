namespace IXRARIX.UI.Filters
{
    /// <summary>
    /// How a filter asks the visuals to draw: shaded faces or lines only.
    /// </summary>
    public enum GraphicQuality
    {
        PICTURE_VIEW,
        LINE_VIEW,
    }
}
