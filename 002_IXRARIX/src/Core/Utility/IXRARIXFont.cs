namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// A font as plain values: family name, size in points and style. The UI builds its own font
    /// from these where it draws text.
    /// </summary>
    public class IXRARIXFont
    {
        public IXRARIXFont(string name, double size, IXRARIXFontStyle style = IXRARIXFontStyle.Regular)
        {
            Name = name;
            Size = size;
            Style = style;
        }

        public string Name { get; }
        public double Size { get; }
        public IXRARIXFontStyle Style { get; }

        public bool Bold => (Style & IXRARIXFontStyle.Bold) != 0;
        public bool Italic => (Style & IXRARIXFontStyle.Italic) != 0;
    }
}
