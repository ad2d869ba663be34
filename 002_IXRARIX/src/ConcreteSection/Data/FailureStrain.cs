namespace IXRARIX.ConcreteSection.Data
{
    /// <summary>
    /// Which concrete strain marks failure at the extreme compression fibre. Stored in project
    /// files as an Int16, so the numbers are fixed.
    /// </summary>
    public enum FailureStrain
    {
        /// <summary>
        /// Failure at the strain of peak stress, εo.
        /// </summary>
        Epso = 0,
        /// <summary>
        /// Failure at the ultimate strain, εu.
        /// </summary>
        Epsu = 1,
        /// <summary>
        /// Files before this setting existed: εu at the extreme fibre, falling towards εo as the
        /// neutral axis leaves the section.
        /// </summary>
        Epso_Epsu = 2
    }
}
