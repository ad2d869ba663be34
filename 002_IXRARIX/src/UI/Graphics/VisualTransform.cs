using System;
using System.Windows.Media.Media3D;

using IXRARIX.UI.Utilities;

namespace IXRARIX.UI.Graphics
{
    /// <summary>
    /// The transform of one visual, made of the parts its type flags ask for, in this order:
    /// a scale from pixels to model units (geometry built in pixels keeps its size on screen),
    /// a selection expander (a selected object grows), a line placement (geometry built along the
    /// unit Z axis is laid from one point to another) and an offset to the object's position.
    /// </summary>
    public class VisualTransform
    {
        #region Types

        [Flags]
        public enum ETTransformType
        {
            NONE = 0,
            /// <summary>Scales X, Y and Z by the size of a pixel.</summary>
            PIXEL_ALL_TRANFORM = 1,
            /// <summary>Scales X and Y by the size of a pixel; Z stays in model units.</summary>
            PIXEL_XY_TRANSFORM = 2,
            /// <summary>Stretches the unit Z axis from the line's start to its end.</summary>
            LINE_TRANSFORM = 4,
            /// <summary>Turns the Z axis along the line and moves to its start, keeping the length.</summary>
            SHAPE_LINE_TRANSFORM = 8,
            /// <summary>A selected object grows by half in every direction.</summary>
            SELECTION_ALL_EXPANDER = 16,
            /// <summary>A selected object grows by a quarter in X and Y.</summary>
            SMALL_SELECTION_XY_EXPANDER = 32,
            /// <summary>Moves the object to its position.</summary>
            OFFSET_TRANSFORM = 64,
        }

        #endregion

        #region Private Data

        private const double SELECTION_SCALE = 1.5;
        private const double SMALL_SELECTION_SCALE = 1.25;

        private readonly ETTransformType mType;
        private readonly ScaleTransform3D mPixelScale = new ScaleTransform3D();
        private readonly ScaleTransform3D mSelectionScale = new ScaleTransform3D();
        private readonly MatrixTransform3D mLine = new MatrixTransform3D();
        private readonly TranslateTransform3D mOffset = new TranslateTransform3D();
        private readonly Transform3DGroup mGroup = new Transform3DGroup();

        #endregion

        #region Constructors

        public VisualTransform(ETTransformType type)
        {
            mType = type;
            if (Has(ETTransformType.PIXEL_ALL_TRANFORM) || Has(ETTransformType.PIXEL_XY_TRANSFORM))
            {
                mGroup.Children.Add(mPixelScale);
            }
            if (Has(ETTransformType.SELECTION_ALL_EXPANDER) || Has(ETTransformType.SMALL_SELECTION_XY_EXPANDER))
            {
                mGroup.Children.Add(mSelectionScale);
            }
            if (Has(ETTransformType.LINE_TRANSFORM) || Has(ETTransformType.SHAPE_LINE_TRANSFORM))
            {
                mGroup.Children.Add(mLine);
            }
            if (Has(ETTransformType.OFFSET_TRANSFORM))
            {
                mGroup.Children.Add(mOffset);
            }
        }

        #endregion

        #region Accessors

        /// <summary>
        /// The transform to give the visual; the parts change in place, so it is set once.
        /// </summary>
        public Transform3D Transform => mGroup;

        /// <summary>
        /// Whether a position or a line has been given yet.
        /// </summary>
        public bool HasBeenSet { get; private set; }

        #endregion

        #region Public Methods

        public void UpdatePosition(double x, double y, double z)
        {
            mOffset.OffsetX = x;
            mOffset.OffsetY = y;
            mOffset.OffsetZ = z;
            HasBeenSet = true;
        }

        /// <summary>
        /// Lays the geometry's Z axis from start to end with its Y axis along localY (made square
        /// to the line). A line of no length leaves the placement as it was.
        /// </summary>
        public void UpdateLineLocation(Point3D start, Point3D end, Core.Geometry.Vector3D sectionY)
        {
            Vector3D localY = sectionY.ToMediaVector3D();
            Vector3D z = end - start;
            double length = z.Length;
            if (length <= 0) return;
            z /= length;
            Vector3D x = Vector3D.CrossProduct(localY, z);
            if (x.Length <= 0)
            {
                // localY along the line: any square direction does.
                x = Vector3D.CrossProduct(Math.Abs(z.X) < 0.9 ? new Vector3D(1, 0, 0) : new Vector3D(0, 1, 0), z);
            }
            x.Normalize();
            Vector3D y = Vector3D.CrossProduct(z, x);
            double zScale = Has(ETTransformType.LINE_TRANSFORM) ? length : 1;
            mLine.Matrix = new Matrix3D(x.X, x.Y, x.Z, 0,
                                        y.X, y.Y, y.Z, 0,
                                        z.X * zScale, z.Y * zScale, z.Z * zScale, 0,
                                        start.X, start.Y, start.Z, 1);
            HasBeenSet = true;
        }

        /// <summary>
        /// Model units per screen pixel, from the viewport.
        /// </summary>
        public void UpdatePixelSize(double pixelSize)
        {
            if (pixelSize <= 0) return;
            mPixelScale.ScaleX = pixelSize;
            mPixelScale.ScaleY = pixelSize;
            mPixelScale.ScaleZ = Has(ETTransformType.PIXEL_ALL_TRANFORM) ? pixelSize : 1;
        }

        public void UpdateSelection(bool selected)
        {
            double scale = !selected ? 1 : Has(ETTransformType.SELECTION_ALL_EXPANDER) ? SELECTION_SCALE : SMALL_SELECTION_SCALE;
            mSelectionScale.ScaleX = scale;
            mSelectionScale.ScaleY = scale;
            mSelectionScale.ScaleZ = Has(ETTransformType.SELECTION_ALL_EXPANDER) ? scale : 1;
        }

        #endregion

        private bool Has(ETTransformType flag)
        {
            return (mType & flag) == flag;
        }
    }
}
