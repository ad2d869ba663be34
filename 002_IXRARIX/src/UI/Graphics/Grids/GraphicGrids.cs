using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using IXRARIX.Data.Grids;
using IXRARIX.UI.Utilities;

namespace IXRARIX.UI.Graphics.Grids
{
    /// <summary>
    /// Draws the visible drawing grids of the grid manager as lines in the model's XY plane: the
    /// lines through the origin in the grid highlight colour, the others in the grid line colour.
    /// Hidden, it draws nothing.
    /// </summary>
    public class GraphicGrids : ModelVisual3D
    {
        /// <summary>
        /// Line width as a share of the smaller spacing.
        /// </summary>
        private const double LINE_SHARE = 0.02;

        public Visibility Visibility { get; set; } = Visibility.Visible;

        /// <summary>
        /// Adds the grid lines to the target.
        /// </summary>
        public void DrawGrid(ref ModelVisual3D target)
        {
            if (target == null || Visibility != Visibility.Visible) return;
            var lineMaterial = new DiffuseMaterial(new SolidColorBrush(GridManager.GridLineColorPreference.ColorValue.ToMediaColor()));
            var axisMaterial = new DiffuseMaterial(new SolidColorBrush(GridManager.GridHighlightColorPreference.ColorValue.ToMediaColor()));
            foreach (RectangularGrid grid in GridManager.Manager.Grids)
            {
                if (!grid.IsVisible || grid.SpacingX <= 0 || grid.SpacingY <= 0) continue;
                var lines = new MeshGeometry3D();
                var axes = new MeshGeometry3D();
                double half = LINE_SHARE * System.Math.Min(grid.SpacingX, grid.SpacingY) / 2;
                for (int i = -grid.DivisionsX; i <= grid.DivisionsX; i++)
                {
                    double x = i * grid.SpacingX;
                    AddStrip(i == 0 ? axes : lines, new Rect(x - half, -grid.HalfHeight, 2 * half, 2 * grid.HalfHeight));
                }
                for (int j = -grid.DivisionsY; j <= grid.DivisionsY; j++)
                {
                    double y = j * grid.SpacingY;
                    AddStrip(j == 0 ? axes : lines, new Rect(-grid.HalfWidth, y - half, 2 * grid.HalfWidth, 2 * half));
                }
                var group = new Model3DGroup();
                group.Children.Add(new GeometryModel3D(lines, lineMaterial) { BackMaterial = lineMaterial });
                group.Children.Add(new GeometryModel3D(axes, axisMaterial) { BackMaterial = axisMaterial });
                target.Children.Add(new ModelVisual3D { Content = group });
            }
        }

        private static void AddStrip(MeshGeometry3D mesh, Rect r)
        {
            int first = mesh.Positions.Count;
            mesh.Positions.Add(new Point3D(r.Left, r.Top, 0));
            mesh.Positions.Add(new Point3D(r.Right, r.Top, 0));
            mesh.Positions.Add(new Point3D(r.Right, r.Bottom, 0));
            mesh.Positions.Add(new Point3D(r.Left, r.Bottom, 0));
            foreach (int k in new[] { 0, 1, 2, 0, 2, 3 })
            {
                mesh.TriangleIndices.Add(first + k);
            }
        }
    }
}
