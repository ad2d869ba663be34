namespace IXRARIX.Core.Licensing
{
    /// <summary>
    /// A part of the program whose availability depends on the licence.
    /// </summary>
    public abstract class Feature
    {
        public abstract bool IsSupported(ProductLevel level, LicenseType type);
    }
}
