namespace IXRARIX.Data
{
    /// <summary>
    /// A problem found while loading the program's data, with what the user can do about it and
    /// where.
    /// </summary>
    public class BaseDataError
    {
        public BaseDataError(string error, string solution, string location)
        {
            Error = error;
            Solution = solution;
            Location = location;
        }

        public string Error { get; }
        public string Solution { get; }
        public string Location { get; }

        public override string ToString() => $"{Error}. {Solution} ({Location}).";
    }
}
