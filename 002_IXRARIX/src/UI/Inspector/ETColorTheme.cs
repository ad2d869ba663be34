namespace IXRARIX.UI.Inspector
{
    /// <summary>
    /// The colours of the inspector's category headers and rows.
    /// </summary>
    public enum ETColorTheme
    {
        DefaultTheme,
        GrayTheme
    }
}
