/*
 * Read-only view of a project file's current name, default path, description and extension.
 */
namespace IXRARIX.Core.Utility
{
    public interface IReadonlyProjectFile
    {
        #region Properties

        string CurrentName { get; }
        string DefaultPath { get; }
        string FileDescription { get; }
        string FileExtension { get; }
        #endregion
    }
}
