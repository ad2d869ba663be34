using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using IXRARIX.Core.Interfaces;
using IXRARIX.Data.UI;

namespace IXRARIX.UI.Graphics.Objects
{
    /// <summary>
    /// The orientation cube in the corner of a view: a unit cube with named faces and the three
    /// axes in their colours, turned with the main camera so it shows which way the model faces.
    /// </summary>
    public class ViewCube : ModelVisual3D
    {
        #region Private Data

        private const double CAMERA_DISTANCE = 5;
        private const double CAMERA_WIDTH = 2.6;

        private Viewport3D mViewport;
        private Visibility mVisibility = Visibility.Visible;

        #endregion

        #region Accessors

        /// <summary>
        /// Shows or hides the viewport the cube is drawn in.
        /// </summary>
        public Visibility Visibility
        {
            get => mVisibility;
            set
            {
                mVisibility = value;
                if (mViewport != null) mViewport.Visibility = value;
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Builds the cube in the viewport.
        /// </summary>
        /// <param name="viewport">The small viewport the cube is drawn in.</param>
        /// <param name="up">The model axis that points up on the screen.</param>
        /// <param name="north">The model direction of the "Front" face.</param>
        /// <param name="faceBrush">The faces.</param>
        /// <param name="textBrush">The face names and edges.</param>
        /// <param name="xColor">The X axis.</param>
        /// <param name="yColor">The Y axis.</param>
        /// <param name="zColor">The Z axis.</param>
        /// <param name="allFaceNames">Whether the side faces are named too, not only top and bottom.</param>
        /// <param name="topName">The name of the face the up axis leaves by.</param>
        /// <param name="bottomName">The name of the opposite face.</param>
        /// <param name="showAxes">Whether the axes are drawn.</param>
        /// <param name="showEdges">Whether the cube's edges are drawn.</param>
        public void CreateModel(Viewport3D viewport, Cartesian up, NorthAxis north, SolidColorBrush faceBrush, SolidColorBrush textBrush,
                                Color xColor, Color yColor, Color zColor, bool allFaceNames, string topName, string bottomName,
                                bool showAxes, bool showEdges)
        {
            mViewport = viewport;
            Children.Clear();
            Vector3D upDir = Axis(up);
            Vector3D northDir = North(north);
            var group = new Model3DGroup();
            group.Children.Add(new AmbientLight(Colors.White));
            foreach (Vector3D normal in new[] { new Vector3D(1, 0, 0), new Vector3D(-1, 0, 0), new Vector3D(0, 1, 0),
                                                new Vector3D(0, -1, 0), new Vector3D(0, 0, 1), new Vector3D(0, 0, -1) })
            {
                string name = normal == upDir ? topName : normal == -upDir ? bottomName
                            : !allFaceNames ? null : normal == northDir ? "Front" : normal == -northDir ? "Back" : null;
                group.Children.Add(Face(normal, FaceMaterial(faceBrush, textBrush, name)));
            }
            if (showEdges)
            {
                var edges = new MeshGeometry3D();
                foreach (var a in new[] { -0.5, 0.5 })
                {
                    foreach (var b in new[] { -0.5, 0.5 })
                    {
                        AddBar(edges, new Point3D(-0.5, a, b), new Point3D(0.5, a, b), 0.03);
                        AddBar(edges, new Point3D(a, -0.5, b), new Point3D(a, 0.5, b), 0.03);
                        AddBar(edges, new Point3D(a, b, -0.5), new Point3D(a, b, 0.5), 0.03);
                    }
                }
                group.Children.Add(new GeometryModel3D(edges, new DiffuseMaterial(textBrush)));
            }
            if (showAxes)
            {
                var origin = new Point3D(-0.5, -0.5, -0.5);
                group.Children.Add(AxisModel(origin, new Vector3D(1, 0, 0), xColor));
                group.Children.Add(AxisModel(origin, new Vector3D(0, 1, 0), yColor));
                group.Children.Add(AxisModel(origin, new Vector3D(0, 0, 1), zColor));
            }
            Content = group;
            if (viewport.Camera == null)
            {
                viewport.Camera = new OrthographicCamera();
            }
            viewport.Visibility = mVisibility;
        }

        /// <summary>
        /// Turns the cube's camera to look as the main camera does.
        /// </summary>
        public void SetCubeCamera(Vector3D lookDirection, Vector3D upDirection)
        {
            if (mViewport == null || lookDirection.Length <= 0) return;
            lookDirection.Normalize();
            var camera = mViewport.Camera as OrthographicCamera ?? new OrthographicCamera();
            camera.Position = new Point3D() - lookDirection * CAMERA_DISTANCE;
            camera.LookDirection = lookDirection;
            camera.UpDirection = upDirection;
            camera.Width = CAMERA_WIDTH;
            mViewport.Camera = camera;
        }

        #endregion

        #region Private Methods

        private static Vector3D Axis(Cartesian c)
        {
            return c == Cartesian.X ? new Vector3D(1, 0, 0) : c == Cartesian.Y ? new Vector3D(0, 1, 0) : new Vector3D(0, 0, 1);
        }

        private static Vector3D North(NorthAxis n)
        {
            switch (n)
            {
                case NorthAxis.PlusX: return new Vector3D(1, 0, 0);
                case NorthAxis.MinusX: return new Vector3D(-1, 0, 0);
                case NorthAxis.PlusY: return new Vector3D(0, 1, 0);
                case NorthAxis.MinusY: return new Vector3D(0, -1, 0);
                case NorthAxis.PlusZ: return new Vector3D(0, 0, 1);
                default: return new Vector3D(0, 0, -1);
            }
        }

        private static Material FaceMaterial(Brush faceBrush, Brush textBrush, string name)
        {
            if (string.IsNullOrEmpty(name)) return new DiffuseMaterial(faceBrush);
            var label = new Border
            {
                Background = faceBrush,
                Width = 100,
                Height = 100,
                Child = new TextBlock
                {
                    Text = name,
                    Foreground = textBrush,
                    FontSize = 22,
                    HorizontalAlignment = HorizontalAlignment.Center,
                    VerticalAlignment = VerticalAlignment.Center
                }
            };
            return new DiffuseMaterial(new VisualBrush(label));
        }

        /// <summary>
        /// The face of the unit cube centred on the origin with the given outward normal.
        /// </summary>
        private static GeometryModel3D Face(Vector3D normal, Material material)
        {
            Vector3D u = Math.Abs(normal.Z) > 0 ? new Vector3D(1, 0, 0) : new Vector3D(0, 0, 1);
            Vector3D v = Vector3D.CrossProduct(normal, u);
            Point3D c = new Point3D() + normal * 0.5;
            return new GeometryModel3D(Quad(c - u * 0.5 - v * 0.5, u, v), material);
        }

        /// <summary>
        /// A flat four-cornered face from corner along across and up, its texture (a label, a
        /// cube face) upright on it (also the axis names and the column-line bubbles).
        /// </summary>
        internal static MeshGeometry3D Quad(Point3D corner, Vector3D across, Vector3D up)
        {
            var mesh = new MeshGeometry3D();
            mesh.Positions.Add(corner);
            mesh.Positions.Add(corner + across);
            mesh.Positions.Add(corner + across + up);
            mesh.Positions.Add(corner + up);
            mesh.TextureCoordinates.Add(new Point(0, 1));
            mesh.TextureCoordinates.Add(new Point(1, 1));
            mesh.TextureCoordinates.Add(new Point(1, 0));
            mesh.TextureCoordinates.Add(new Point(0, 0));
            foreach (int k in new[] { 0, 1, 2, 0, 2, 3 })
            {
                mesh.TriangleIndices.Add(k);
            }
            return mesh;
        }

        private static GeometryModel3D AxisModel(Point3D origin, Vector3D dir, Color color)
        {
            var mesh = new MeshGeometry3D();
            AddBar(mesh, origin, origin + dir * 1.4, 0.06);
            return new GeometryModel3D(mesh, new DiffuseMaterial(new SolidColorBrush(color)));
        }

        /// <summary>
        /// Adds a square bar of the given thickness from start to end (also the axis arrows' shafts).
        /// </summary>
        internal static void AddBar(MeshGeometry3D mesh, Point3D start, Point3D end, double thickness)
        {
            Vector3D along = end - start;
            Vector3D a = Vector3D.CrossProduct(along, Math.Abs(along.Z) < 1e-9 ? new Vector3D(0, 0, 1) : new Vector3D(1, 0, 0));
            a.Normalize();
            Vector3D b = Vector3D.CrossProduct(along, a);
            b.Normalize();
            a *= thickness / 2;
            b *= thickness / 2;
            int first = mesh.Positions.Count;
            foreach (Point3D p in new[] { start, end })
            {
                mesh.Positions.Add(p - a - b);
                mesh.Positions.Add(p + a - b);
                mesh.Positions.Add(p + a + b);
                mesh.Positions.Add(p - a + b);
            }
            for (int i = 0; i < 4; i++)
            {
                int j = (i + 1) % 4;
                foreach (int k in new[] { first + i, first + j, first + 4 + j, first + i, first + 4 + j, first + 4 + i })
                {
                    mesh.TriangleIndices.Add(k);
                }
            }
        }

        #endregion
    }
}
