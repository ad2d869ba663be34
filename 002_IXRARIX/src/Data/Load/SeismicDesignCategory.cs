namespace IXRARIX.Data.Load
{
    /// <summary>
    /// Seismic Design Category of ASCE 7 11.6. Stored in project files as an Int16.
    /// </summary>
    public enum SeismicDesignCategory
    {
        A = 0,
        B = 1,
        C = 2,
        D = 3,
        E = 4,
        F = 5
    }
}
