/*
 * Wraps one drawing grid for the inspector. Each getter reads the held grid. Each setter builds a
 * new RectangularGrid that differs in one argument and passes it to Replace, and the other
 * arguments are copied from the grid held at that moment.
 */
using System.ComponentModel;
using IXRARIX.Data;
using IXRARIX.Data.Grids;

namespace IXRARIX.UI.Graphics.Grids
{
    /// <summary>
    /// The inspector rows of a drawing grid. The grid itself can't change, so each edit puts a
    /// changed copy in its place in the GridManager.
    /// </summary>
    [DisplayName("Grid")]
    public class UIRectangularGrid : UIObject
    {
        /// <summary>
        /// The grid that the next edit copies its other values from and passes to Modify as the old
        /// one.
        /// </summary>
        private RectangularGrid mGrid;

        public UIRectangularGrid(RectangularGrid grid)
        {
            mGrid = grid;
        }

        public string Name => mGrid.Name;

        public bool IsVisible
        {
            get => mGrid.IsVisible;
            // Unticking IsVisible on a grid with spacings 1 and 2 gives a copy holding false,
            // spacings 1 and 2, and the same divisions.
            set => Replace(new RectangularGrid(mGrid.Name, value, mGrid.SpacingX, mGrid.SpacingY, mGrid.DivisionsX, mGrid.DivisionsY));
        }

        public double SpacingX
        {
            get => mGrid.SpacingX;
            set => Replace(new RectangularGrid(mGrid.Name, mGrid.IsVisible, value, mGrid.SpacingY, mGrid.DivisionsX, mGrid.DivisionsY));
        }

        public double SpacingY
        {
            get => mGrid.SpacingY;
            set => Replace(new RectangularGrid(mGrid.Name, mGrid.IsVisible, mGrid.SpacingX, value, mGrid.DivisionsX, mGrid.DivisionsY));
        }

        public int DivisionsX
        {
            get => mGrid.DivisionsX;
            set => Replace(new RectangularGrid(mGrid.Name, mGrid.IsVisible, mGrid.SpacingX, mGrid.SpacingY, value, mGrid.DivisionsY));
        }

        public int DivisionsY
        {
            get => mGrid.DivisionsY;
            set => Replace(new RectangularGrid(mGrid.Name, mGrid.IsVisible, mGrid.SpacingX, mGrid.SpacingY, mGrid.DivisionsX, value));
        }

        private void Replace(RectangularGrid grid)
        {
            // Modify gets the old grid before the field moves on; swapping these lines would pass
            // the new grid twice.
            GridManager.Manager.Modify(mGrid, grid);
            mGrid = grid;
        }
    }
}
