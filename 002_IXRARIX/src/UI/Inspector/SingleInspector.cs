using System.Collections.Generic;
using IXRARIX.Data;

namespace IXRARIX.UI.Inspector
{
    /// <summary>
    /// An inspector of one object, such as a dialog's settings or a view's filter.
    /// </summary>
    public class SingleInspector : Inspector
    {
        private readonly UIObject mSingle;

        public SingleInspector(UIObject single)
        {
            mSingle = single;
        }

        public UIObject Single => mSingle;

        protected override IEnumerable<UIObject> Objects => new[] { mSingle };
    }
}
