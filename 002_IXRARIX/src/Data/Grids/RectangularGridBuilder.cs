/*
 * Copies the six values of a RectangularGrid into settable properties so they can be changed one
 * by one, then passes them back through the grid's constructor to make a new grid; the grid passed
 * in is not changed.
 */
namespace IXRARIX.Data.Grids
{
    /// <summary>
    /// The changeable copy of a rectangular grid, made into a new grid by ToImmutable.
    /// </summary>
    public class RectangularGridBuilder
    {
        public RectangularGridBuilder(RectangularGrid grid)
        {
            Name = grid.Name;
            IsVisible = grid.IsVisible;
            SpacingX = grid.SpacingX;
            SpacingY = grid.SpacingY;
            DivisionsX = grid.DivisionsX;
            DivisionsY = grid.DivisionsY;
        }

        public string Name { get; set; }

        public bool IsVisible { get; set; }

        public double SpacingX { get; set; }

        public double SpacingY { get; set; }

        public int DivisionsX { get; set; }

        public int DivisionsY { get; set; }

        /// <summary>
        /// No value is checked here: a negative spacing or zero divisions goes into the new grid
        /// unchanged, and each call makes a separate grid.
        /// </summary>
        public RectangularGrid ToImmutable()
        {
            return new RectangularGrid(Name, IsVisible, SpacingX, SpacingY, DivisionsX, DivisionsY);
        }
    }
}
