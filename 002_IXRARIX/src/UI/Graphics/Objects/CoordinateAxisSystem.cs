using System;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using Ab3d.Cameras;

namespace IXRARIX.UI.Graphics.Objects
{
    /// <summary>
    /// The global axes drawn at the origin of a view: a bar along each axis in its colour with its
    /// name at the end. The bars and names keep their size on the screen (they are sized in pixels
    /// and rebuilt when the pixel size changes), and the names are turned to face the camera.
    /// </summary>
    public class CoordinateAxisSystem : ModelVisual3D
    {
        #region Private Data

        private const double DEFAULT_LABEL_PIXELS = 14;

        private readonly ModelVisual3D mLabelParent;
        private readonly ModelVisual3D mLabels = new ModelVisual3D();
        private readonly string[] mNames;
        private readonly Color[] mColors;
        private readonly Material[] mNameMaterials;
        private readonly double mLabelPixels;
        private readonly double mLength;
        private readonly double mThickness;
        private double mPixelSize = 1;

        private static readonly Vector3D[] sAxes = { new Vector3D(1, 0, 0), new Vector3D(0, 1, 0), new Vector3D(0, 0, 1) };

        #endregion

        /// <summary>
        /// Builds the axes.
        /// </summary>
        /// <param name="labelParent">The visual the names go in (drawn after the solid visuals, as
        /// the names have a clear background).</param>
        /// <param name="xName">The name of the X axis; "X" when null.</param>
        /// <param name="yName">The name of the Y axis; "Y" when null.</param>
        /// <param name="zName">The name of the Z axis; "Z" when null.</param>
        /// <param name="labelPixels">The height of the names in pixels; a default when NaN.</param>
        /// <param name="pixelLength">The length of the bars in pixels.</param>
        /// <param name="pixelThickness">The thickness of the bars in pixels.</param>
        public CoordinateAxisSystem(ModelVisual3D labelParent, string xName, string yName, string zName, double labelPixels,
            Color xColor, Color yColor, Color zColor, double pixelLength, double pixelThickness)
        {
            mLabelParent = labelParent;
            mNames = new[] { xName ?? "X", yName ?? "Y", zName ?? "Z" };
            mColors = new[] { xColor, yColor, zColor };
            mNameMaterials = new Material[3];
            for (int i = 0; i < 3; i++)
            {
                var text = new TextBlock { Text = mNames[i], Foreground = new SolidColorBrush(mColors[i]) };
                mNameMaterials[i] = new DiffuseMaterial(new VisualBrush(text));
            }
            mLabelPixels = double.IsNaN(labelPixels) ? DEFAULT_LABEL_PIXELS : labelPixels;
            mLength = pixelLength;
            mThickness = pixelThickness;
            mLabelParent?.Children.Add(mLabels);
            UpdateStaticObjects(1);
        }

        #region Public Methods

        /// <summary>
        /// Rebuilds the bars for the size of a pixel in model units.
        /// </summary>
        public void UpdateStaticObjects(double pixelSize)
        {
            if (pixelSize <= 0 || double.IsNaN(pixelSize)) return;
            mPixelSize = pixelSize;
            var group = new Model3DGroup();
            for (int i = 0; i < 3; i++)
            {
                var mesh = new MeshGeometry3D();
                ViewCube.AddBar(mesh, new Point3D(), new Point3D() + sAxes[i] * mLength * pixelSize, mThickness * pixelSize);
                group.Children.Add(new GeometryModel3D(mesh, new DiffuseMaterial(new SolidColorBrush(mColors[i]))));
            }
            Content = group;
        }

        /// <summary>
        /// Puts the names at the ends of the bars, facing the camera (their pictures are made once).
        /// </summary>
        public void UpdateText(TargetPositionCamera camera)
        {
            ProjectionCamera current = camera?.CurrentCamera;
            if (current == null) return;
            Vector3D up = current.UpDirection;
            Vector3D right = Vector3D.CrossProduct(current.LookDirection, up);
            if (right.Length < 1e-12) return;
            right.Normalize();
            up = Vector3D.CrossProduct(right, current.LookDirection);
            up.Normalize();
            double height = mLabelPixels * mPixelSize;
            var group = new Model3DGroup();
            for (int i = 0; i < 3; i++)
            {
                Point3D at = new Point3D() + sAxes[i] * (mLength * mPixelSize + height / 2);
                double width = height * 0.7 * mNames[i].Length;
                var mesh = ViewCube.Quad(at - up * height / 2, right * width, up * height);
                group.Children.Add(new GeometryModel3D(mesh, mNameMaterials[i]));
            }
            mLabels.Content = group;
        }

        /// <summary>
        /// Takes the axes and their names out of the view.
        /// </summary>
        public void Delete()
        {
            mLabelParent?.Children.Remove(mLabels);
            mLabels.Content = null;
            Content = null;
        }

        #endregion

    }
}
