namespace IXRARIX.Core.Interfaces
{
    /// <summary>
    /// An object saved with a project-wide ID, so other objects can refer to it by that ID in a file.
    /// </summary>
    public interface IID
    {
        int ID { get; }
    }
}
