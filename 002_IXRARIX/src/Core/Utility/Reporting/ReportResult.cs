namespace IXRARIX.Core.Utility.Reporting
{
    /// <summary>
    /// One named, described value of a report, already written as text.
    /// </summary>
    public abstract class ReportResult
    {
        protected ReportResult(string name, string description)
        {
            Name = name;
            Description = description;
        }

        public string Name { get; }
        public string Description { get; }
        public abstract string Value { get; }
    }
}
