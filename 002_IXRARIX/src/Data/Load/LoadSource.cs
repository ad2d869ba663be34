namespace IXRARIX.Data.Load
{
    /// <summary>
    /// The kind of load a service case holds, named after the ASCE 7 load symbols. Stored in
    /// project files as an Int32, so the numbers are fixed; the values from Dead_Loads to
    /// LoadUtilities.LastLoadSource must stay contiguous, since the load manager walks them.
    /// </summary>
    public enum LoadSource
    {
        Dead_Loads = 0,
        Live_Loads = 1,
        Roof_Live_Loads = 2,
        Snow_Loads = 3,
        Rain_Loads = 4,
        Wind_X_Loads = 5,
        Wind_Y_Loads = 6,
        Seismic_X_Loads = 7,
        Seismic_Y_Loads = 8
    }
}
