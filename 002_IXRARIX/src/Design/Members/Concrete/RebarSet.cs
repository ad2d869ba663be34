namespace IXRARIX.Design.Members.Concrete
{
    /// <summary>
    /// A number of bars of one size.
    /// </summary>
    public class RebarSet
    {
        private readonly int mCount;
        private readonly RebarSize mSize;

        public RebarSet(int count, RebarSize size)
        {
            mCount = count;
            mSize = size;
        }

        public int Count => mCount;
        public RebarSize Size => mSize;

        /// <summary>
        /// Null when valid, else the message.
        /// </summary>
        public string Error => mCount < 0 ? "The number of bars cannot be negative." : null;
    }
}
