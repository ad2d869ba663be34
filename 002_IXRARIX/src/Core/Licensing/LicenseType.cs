namespace IXRARIX.Core.Licensing
{
    /// <summary>
    /// The kind of licence the program runs under; None until the licence server grants one.
    /// </summary>
    public enum LicenseType
    {
        None,
        Commercial,
        FreeTrial,
        Educational,
        BetaTest,
    }
}
