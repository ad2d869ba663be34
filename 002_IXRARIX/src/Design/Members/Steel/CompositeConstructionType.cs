namespace IXRARIX.Design.Members.Steel
{
    /// <summary>
    /// Design in this way can reduce the amount required to support the concrete (with shores) to nothing after a period of time for curing.
    /// Alternative, support the concrete all the time.
    /// </summary>
    public enum CompositeConstructionType
    {
        /// <summary>
        /// Shoring approach changes which loads act on the steel alone.
        /// </summary>
        Shored,
        Unshored_Approximate,
        Unshored_DefinedLoads
    }
}
