namespace IXRARIX.UI.Graphics
{
    /// <summary>
    /// The two graphic views the visuals are drawn in.
    /// </summary>
    public enum GraphicMode
    {
        Model,
        Results,
    }
}
