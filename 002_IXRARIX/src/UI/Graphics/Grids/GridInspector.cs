using System;
using System.Collections.Generic;
using System.Linq;
using IXRARIX.Data;
using IXRARIX.Data.Grids;
using IXRARIX.UI.Inspector;

namespace IXRARIX.UI.Graphics.Grids
{
    /// <summary>
    /// The Grid tab: the drawing grids of the GridManager, one row set each. An edit replaces the
    /// grid in the manager and tells the owner through the modified callback.
    /// </summary>
    public class GridInspector : IXRARIX.UI.Inspector.Inspector
    {
        private readonly Action mModified;
        private readonly bool mShowHidden;
        private List<UIRectangularGrid> mGrids;

        /// <param name="modified">Called after each grid edit.</param>
        /// <param name="showHidden">Whether grids that are not shown are listed too.</param>
        public GridInspector(Action modified, bool showHidden)
        {
            mModified = modified;
            mShowHidden = showHidden;
        }

        protected override IEnumerable<UIObject> Objects => mGrids ?? (mGrids = GridManager.Manager.Grids
            .Where(g => mShowHidden || g.IsVisible)
            .Select(g => new UIRectangularGrid(g))
            .ToList());

        public override void OnObjectsModified()
        {
            mGrids = null;
            mModified?.Invoke();
            Refresh();
        }

        /// <summary>
        /// The grids are read again; a new or opened project brings its own grids.
        /// </summary>
        public void OnChange(bool projectChange)
        {
            if (projectChange || mGrids == null)
            {
                mGrids = null;
                Refresh();
            }
        }
    }
}
