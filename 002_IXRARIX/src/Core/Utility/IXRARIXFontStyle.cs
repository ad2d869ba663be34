using System;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// Bold and italic, alone or together.
    /// </summary>
    [Flags]
    public enum IXRARIXFontStyle
    {
        Regular = 0,
        Bold = 1,
        Italic = 2
    }
}
