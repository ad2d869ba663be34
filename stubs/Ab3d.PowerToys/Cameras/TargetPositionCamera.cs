// Stand-in for Ab3d PowerToys' TargetPositionCamera: an invisible element that turns Heading,
// Attitude, Bank, TargetPosition, Offset and CameraWidth into a WPF OrthographicCamera and sets
// it on TargetViewport3D (the program sizes its view only through CameraWidth).
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Media3D;
using Ab3d.Common.Cameras;

namespace Ab3d.Cameras
{
	public class TargetPositionCamera : FrameworkElement
	{
		public static readonly DependencyProperty TargetViewport3DProperty = DependencyProperty.Register(
			nameof(TargetViewport3D), typeof(Viewport3D), typeof(TargetPositionCamera),
			new PropertyMetadata(null, (d, e) => ((TargetPositionCamera)d).Update()));

		private readonly OrthographicCamera mCamera = new OrthographicCamera();
		private double mHeading;
		private double mAttitude;
		private double mBank;
		private Point3D mTargetPosition;
		private Vector3D mOffset;
		private double mCameraWidth = 100;

		public TargetPositionCamera()
		{
			IsHitTestVisible = false;
			Update();
		}

		public Viewport3D TargetViewport3D
		{
			get => (Viewport3D)GetValue(TargetViewport3DProperty);
			set => SetValue(TargetViewport3DProperty, value);
		}

		/// <summary>Turn about the up axis, degrees; positive turns the view to the right.</summary>
		public double Heading { get => mHeading; set { mHeading = value; Update(); } }

		/// <summary>Tilt about the horizontal axis, degrees; positive looks up.</summary>
		public double Attitude { get => mAttitude; set { mAttitude = value; Update(); } }

		/// <summary>Roll about the look direction, degrees.</summary>
		public double Bank { get => mBank; set { mBank = value; Update(); } }

		public Point3D TargetPosition { get => mTargetPosition; set { mTargetPosition = value; Update(); } }

		/// <summary>Shifts the camera and what it looks at.</summary>
		public Vector3D Offset { get => mOffset; set { mOffset = value; Update(); } }

		/// <summary>Width of the view in world units.</summary>
		public double CameraWidth { get => mCameraWidth; set { mCameraWidth = value; Update(); } }

		public double NearPlaneDistance { get => mCamera.NearPlaneDistance; set => mCamera.NearPlaneDistance = value; }

		public double FarPlaneDistance { get => mCamera.FarPlaneDistance; set => mCamera.FarPlaneDistance = value; }

		public ShowCameraLightType ShowCameraLight { get; set; }

		public ProjectionCamera CurrentCamera => mCamera;

		public void MoveLeft(double distance) => Move(-Right() * distance);

		public void MoveRight(double distance) => Move(Right() * distance);

		public void MoveUp(double distance) => Move(mCamera.UpDirection * distance);

		public void MoveDown(double distance) => Move(-mCamera.UpDirection * distance);

		/// <summary>
		/// World to screen-pixel matrix of TargetViewport3D (view, orthographic projection and
		/// viewport scaling); false while the viewport has no size.
		/// </summary>
		public bool GetWorldToViewportMatrix(ref Matrix3D worldToViewportMatrix, bool forceMatrixRefresh)
		{
			Viewport3D viewport = TargetViewport3D;
			if (viewport == null || viewport.ActualWidth <= 0 || viewport.ActualHeight <= 0 || mCameraWidth <= 0)
			{
				return false;
			}
			double w = viewport.ActualWidth;
			double h = viewport.ActualHeight;
			Vector3D z = -mCamera.LookDirection;
			z.Normalize();
			Vector3D x = Vector3D.CrossProduct(mCamera.UpDirection, z);
			x.Normalize();
			Vector3D y = Vector3D.CrossProduct(z, x);
			Vector3D p = (Vector3D)mCamera.Position;
			var view = new Matrix3D(x.X, y.X, z.X, 0, x.Y, y.Y, z.Y, 0, x.Z, y.Z, z.Z, 0,
				-Vector3D.DotProduct(x, p), -Vector3D.DotProduct(y, p), -Vector3D.DotProduct(z, p), 1);
			double near = mCamera.NearPlaneDistance;
			double far = double.IsInfinity(mCamera.FarPlaneDistance) ? near + 1e6 : mCamera.FarPlaneDistance;
			var projection = new Matrix3D(2 / mCameraWidth, 0, 0, 0, 0, 2 * w / (h * mCameraWidth), 0, 0,
				0, 0, 1 / (near - far), 0, 0, 0, near / (near - far), 1);
			var toPixels = new Matrix3D(w / 2, 0, 0, 0, 0, -h / 2, 0, 0, 0, 0, 1, 0, w / 2, h / 2, 0, 1);
			worldToViewportMatrix = view * projection * toPixels;
			return true;
		}

		private Vector3D Right()
		{
			Vector3D right = Vector3D.CrossProduct(mCamera.LookDirection, mCamera.UpDirection);
			right.Normalize();
			return right;
		}

		private void Move(Vector3D by)
		{
			mTargetPosition += by;
			Update();
		}

		private void Update()
		{
			// Bank first, then attitude, then heading, applied to the view that looks down -Z
			// with +Y up.
			var rotation = new Matrix3D();
			rotation.Rotate(new Quaternion(new Vector3D(0, 0, 1), -mBank));
			rotation.Rotate(new Quaternion(new Vector3D(1, 0, 0), mAttitude));
			rotation.Rotate(new Quaternion(new Vector3D(0, 1, 0), -mHeading));
			Vector3D look = rotation.Transform(new Vector3D(0, 0, -1));
			mCamera.LookDirection = look;
			mCamera.UpDirection = rotation.Transform(new Vector3D(0, 1, 0));
			mCamera.Position = mTargetPosition + mOffset - look * Math.Max(mCameraWidth, 1);
			mCamera.Width = mCameraWidth;
			Viewport3D viewport = TargetViewport3D;
			if (viewport != null && viewport.Camera != mCamera)
			{
				viewport.Camera = mCamera;
			}
		}
	}
}
