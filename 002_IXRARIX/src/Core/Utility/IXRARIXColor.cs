namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// A colour as a plain 32-bit ARGB value, so preferences and data can hold colours without a
    /// UI library; the UI turns it into its own colour type where it draws.
    /// </summary>
    public struct IXRARIXColor
    {
        public static readonly IXRARIXColor LightGray = new IXRARIXColor(0xFFD3D3D3);
        public static readonly IXRARIXColor Blue = new IXRARIXColor(0xFF0000FF);

        public IXRARIXColor(uint argb)
        {
            Argb = argb;
        }

        public uint Argb { get; }

        public byte A => (byte)(Argb >> 24);
        public byte R => (byte)(Argb >> 16);
        public byte G => (byte)(Argb >> 8);
        public byte B => (byte)Argb;

        /// <summary>
        /// The "#AARRGGBB" form.
        /// </summary>
        public override string ToString() => "#" + Argb.ToString("X8");
    }
}
