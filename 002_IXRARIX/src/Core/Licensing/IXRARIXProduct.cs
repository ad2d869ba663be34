namespace IXRARIX.Core.Licensing
{
    /// <summary>
    /// The products of the framework. The number is the product sent to the licence server and the beta portal.
    /// </summary>
    public enum IXRARIXProduct
    {
        CS = 1,
    }
}
