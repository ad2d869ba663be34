using System;
using System.Collections.Generic;
using System.IO;
using IXRARIX.Core.Interfaces;
using IXRARIX.Data.Preferences;

namespace IXRARIX.Data.Grids
{
    /// <summary>
    /// The drawing grids of the open project (one manager for the program), saved with the
    /// window layout. The graphics draw the visible ones in the grid colours.
    /// </summary>
    public class GridManager
    {
        #region Static Fields

        private const int VERSION = 20170622;

        public static readonly GridManager Manager = new GridManager();

        /// <summary>
        /// The grid colours are the product-wide grid preferences.
        /// </summary>
        public static readonly ColorPreference GridLineColorPreference = ProductWidePreferences.GridLineColorPreference;

        public static readonly ColorPreference GridHighlightColorPreference = ProductWidePreferences.GridHighlightColorPreference;

        #endregion

        private readonly List<RectangularGrid> mGrids;

        private GridManager()
        {
            mGrids = PrePopulatedGrids.Grids();
        }

        /// <summary>
        /// Raised when the grids change, for the views to draw them again.
        /// </summary>
        public event EventHandler GridsChanged;

        public IReadOnlyList<RectangularGrid> Grids => mGrids;

        /// <summary>
        /// Back to the grids a new project starts with.
        /// </summary>
        public void Reset()
        {
            mGrids.Clear();
            mGrids.AddRange(PrePopulatedGrids.Grids());
            GridsChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// Puts the changed grid in the place of the old one; an old grid not managed here is
        /// ignored.
        /// </summary>
        public void Modify(RectangularGrid oldGrid, RectangularGrid newGrid)
        {
            int index = mGrids.IndexOf(oldGrid);
            if (index < 0 || newGrid == null) return;
            mGrids[index] = newGrid;
            GridsChanged?.Invoke(this, EventArgs.Empty);
        }

        public void Write(BinaryWriter stream)
        {
            stream.Write(VERSION);
            stream.Write(mGrids.Count);
            foreach (var grid in mGrids)
            {
                grid.Write(stream);
            }
        }

        public void Read(BinaryReader stream)
        {
            ReadFile.CheckVersion(stream, "GridManager", VERSION);
            int count = stream.ReadInt32();
            var grids = new List<RectangularGrid>();
            for (int i = 0; i < count; i++)
            {
                grids.Add(RectangularGrid.Read(stream));
            }
            mGrids.Clear();
            mGrids.AddRange(grids);
            GridsChanged?.Invoke(this, EventArgs.Empty);
        }
    }
}
