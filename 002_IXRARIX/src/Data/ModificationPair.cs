namespace IXRARIX.Data
{
    /// <summary>
    /// One edit of a project object: the registered original and the template holding its new
    /// values.
    /// </summary>
    public class ModificationPair<T>
    {
        public ModificationPair(T original, T template)
        {
            Original = original;
            Template = template;
        }

        public T Original { get; }

        public T Template { get; }
    }
}
