using System;
using System.Collections.Generic;
using System.Linq;
using IXRARIX.Data;

namespace Inspectors
{
    /// <summary>
    /// Helpers of the inspectors that send their objects' pending edits to the controller.
    /// </summary>
    public static class InspectorUtilites
    {
        /// <summary>
        /// The edits of the wrappers that have one: getPair gives null for a wrapper left unchanged.
        /// </summary>
        public static ModificationSet<T> CollectModifiedObjects<T, TUI>(IEnumerable<TUI> uiObjects, Func<TUI, ModificationPair<T>> getPair)
        {
            var set = new ModificationSet<T>();
            set.AddRange(uiObjects.Select(getPair).Where(pair => pair != null));
            return set;
        }
    }
}
