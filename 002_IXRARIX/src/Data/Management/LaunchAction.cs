namespace IXRARIX.Data.Management
{
    /// <summary>
    /// What the program does after the controller's start-up.
    /// </summary>
    public enum LaunchAction
    {
        Normal,
        Exit
    }
}
