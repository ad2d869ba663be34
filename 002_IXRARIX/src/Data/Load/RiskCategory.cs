namespace IXRARIX.Data.Load
{
    /// <summary>
    /// Risk Category of ASCE 7 Table 1.5-1 (IBC Table 1604.5). Stored in project files as an Int16.
    /// </summary>
    public enum RiskCategory
    {
        I = 0,
        II = 1,
        III = 2,
        IV = 3
    }
}
