namespace IXRARIX.Data.Load
{
    /// <summary>
    /// Project settings that enter the seismic load effect of ASCE 7 12.4: E = rho QE ± 0.2 SDS D,
    /// and Omega0 QE in its place for the overstrength combinations.
    /// </summary>
    public interface ICodeCombinationCriteria
    {
        double RhoX { get; }
        double RhoY { get; }
        double OmegaX { get; }
        double OmegaY { get; }
        double SDS { get; }
    }
}
