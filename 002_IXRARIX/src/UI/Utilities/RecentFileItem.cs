namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// A project file listed among the recent or example projects.
    /// </summary>
    public class RecentFileItem
    {
        public RecentFileItem(string filePath)
        {
            FilePath = filePath;
        }

        public string FilePath { get; }

        public override string ToString() => FilePath;
    }
}
