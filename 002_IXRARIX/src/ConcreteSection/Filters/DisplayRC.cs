namespace IXRARIX.ConcreteSection.Filters
{
    /// <summary>
    /// A case as a combo box shows it: the case and the name it is listed under.
    /// </summary>
    public class DisplayRC<T> where T : class
    {
        public DisplayRC(T rc, string name)
        {
            Case = rc;
            Name = name;
        }

        /// <summary>
        /// The case; cleared when the list of cases is rebuilt.
        /// </summary>
        public T Case { get; set; }

        public string Name { get; }

        public override string ToString()
        {
            return Name;
        }
    }
}
