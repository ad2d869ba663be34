using IXRARIX.Data;

namespace IXRARIX.UI.Inspector
{
    /// <summary>
    /// An inspector of one object of a known kind; without an object it makes its own.
    /// </summary>
    public class SingleInspector<T> : SingleInspector where T : UIObject, new()
    {
        public SingleInspector()
            : this(new T())
        {
        }

        public SingleInspector(T single)
            : base(single)
        {
        }

        public new T Single => (T)base.Single;
    }
}
