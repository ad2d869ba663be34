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

        public T Case { get; }

        public string Name { get; }

        public override string ToString()
        {
            return Name;
        }
    }
}
