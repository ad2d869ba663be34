namespace IXRARIX.Data.Load
{
    /// <summary>
    /// What the building codes read from a service case when they build combinations.
    /// </summary>
    public interface IServiceCase
    {
        string Name { get; }
        LoadSource LoadSource { get; }
        bool IncludeInBuildingCodes { get; }
        /// <summary>
        /// A case without loads takes no part in the code combinations.
        /// </summary>
        int LoadCount { get; }
        bool IncludeInAnalysis { get; }
    }
}
