using System;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace IXRARIX.UI.Graphics
{
    /// <summary>
    /// The matrices that take model points to the screen of a 3D viewport (the camera's view,
    /// its projection and the stretch to the viewport's pixels), and the zoom that follows.
    /// </summary>
    public static class GraphicsMathUtils
    {
        /// <summary>
        /// The matrix from the model to the pixels of the viewport; success is false with no
        /// projection camera or an empty viewport.
        /// </summary>
        public static Matrix3D TryWorldToViewportTransform(Viewport3DVisual visual, out bool success)
        {
            success = false;
            if (!(visual?.Camera is ProjectionCamera camera)) return Matrix3D.Identity;
            Rect view = visual.Viewport;
            if (view.Width <= 0 || view.Height <= 0) return Matrix3D.Identity;
            double aspect = view.Width / view.Height;

            Matrix3D result = ViewMatrix(camera);
            if (camera is OrthographicCamera ortho)
            {
                double w = ortho.Width, h = w / aspect;
                result.Append(new Matrix3D(2 / w, 0, 0, 0, 0, 2 / h, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1));
            }
            else if (camera is PerspectiveCamera perspective)
            {
                double xScale = 1 / Math.Tan(perspective.FieldOfView * Math.PI / 360);
                result.Append(new Matrix3D(xScale, 0, 0, 0, 0, xScale * aspect, 0, 0, 0, 0, -1, -1, 0, 0, -1, 0));
            }
            else
            {
                return Matrix3D.Identity;
            }
            // From -1..1 across the view to pixels, Y down.
            result.Append(new Matrix3D(view.Width / 2, 0, 0, 0, 0, -view.Height / 2, 0, 0, 0, 0, 1, 0,
                                       view.X + view.Width / 2, view.Y + view.Height / 2, 0, 1));
            success = true;
            return result;
        }

        /// <summary>
        /// Model units per pixel along up at the origin of the viewport the visual is in; zero
        /// when the visual is not in a viewport.
        /// </summary>
        public static double GetCurrentZoomFactor(Visual3D visual, Vector3D up)
        {
            DependencyObject parent = visual;
            while (parent != null && !(parent is Viewport3DVisual))
            {
                parent = VisualTreeHelper.GetParent(parent);
            }
            Matrix3D m = TryWorldToViewportTransform(parent as Viewport3DVisual, out bool success);
            if (!success || up.Length <= 0) return 0;
            up.Normalize();
            Point3D a = m.Transform(new Point3D());
            Point3D b = m.Transform(new Point3D() + up);
            double pixels = Math.Sqrt((b.X - a.X) * (b.X - a.X) + (b.Y - a.Y) * (b.Y - a.Y));
            return pixels > 0 ? 1 / pixels : 0;
        }

        private static Matrix3D ViewMatrix(ProjectionCamera camera)
        {
            Vector3D z = -camera.LookDirection;
            z.Normalize();
            Vector3D x = Vector3D.CrossProduct(camera.UpDirection, z);
            x.Normalize();
            Vector3D y = Vector3D.CrossProduct(z, x);
            Vector3D p = camera.Position - new Point3D();
            var view = new Matrix3D(x.X, y.X, z.X, 0, x.Y, y.Y, z.Y, 0, x.Z, y.Z, z.Z, 0,
                                    -Vector3D.DotProduct(x, p), -Vector3D.DotProduct(y, p), -Vector3D.DotProduct(z, p), 1);
            if (camera.Transform != null && !camera.Transform.Value.IsIdentity)
            {
                Matrix3D inverse = camera.Transform.Value;
                if (inverse.HasInverse)
                {
                    inverse.Invert();
                    inverse.Append(view);
                    return inverse;
                }
            }
            return view;
        }
    }
}
