using System;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// Bold and italic, alone or together; the values are those of the drawing libraries.
    /// </summary>
    [Flags]
    public enum IXRARIXFontStyle
    {
        Regular = 0,
        Bold = 1,
        Italic = 2
    }
}
