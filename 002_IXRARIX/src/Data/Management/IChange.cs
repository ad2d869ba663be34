namespace IXRARIX.Data.Management
{
    /// <summary>
    /// The part of a command's change record that the controller reads: the error that stopped it.
    /// </summary>
    public interface IChange
    {
        string ErrorMsg { get; }
    }
}
