// Stand-in for Ab3d PowerToys' MouseCameraController: an invisible element that keeps the
// camera, the event source and the mouse/keyboard settings the program gives it. It does not
// move the camera itself; the program's own zoom, pan and rotate commands do.
using System;
using System.Windows;
using Ab3d.Cameras;

namespace Ab3d.Controls
{
	public class MouseCameraController : FrameworkElement
	{
		[Flags]
		public enum MouseAndKeyboardConditions
		{
			Disabled = 0,
			RightMouseButtonPressed = 1,
			AltKey = 2,
			ShiftKey = 4,
		}

		public static readonly DependencyProperty TargetCameraProperty = DependencyProperty.Register(
			nameof(TargetCamera), typeof(TargetPositionCamera), typeof(MouseCameraController));

		public static readonly DependencyProperty EventsSourceElementProperty = DependencyProperty.Register(
			nameof(EventsSourceElement), typeof(FrameworkElement), typeof(MouseCameraController));

		private FrameworkElement mParentView;
		private bool mIsPrimary;

		public MouseCameraController()
		{
			IsHitTestVisible = false;
		}

		public TargetPositionCamera TargetCamera
		{
			get => (TargetPositionCamera)GetValue(TargetCameraProperty);
			set => SetValue(TargetCameraProperty, value);
		}

		public FrameworkElement EventsSourceElement
		{
			get => (FrameworkElement)GetValue(EventsSourceElementProperty);
			set => SetValue(EventsSourceElementProperty, value);
		}

		public bool IsRotateCursorShownOnMouseOver { get; set; }

		public bool IsMouseWheelZoomEnabled { get; set; }

		public MouseAndKeyboardConditions MoveCameraConditions { get; set; }

		public MouseAndKeyboardConditions RotateCameraConditions { get; set; }

		/// <summary>Keeps the view that owns this controller, and whether it is the view's main one.</summary>
		public void SetParent(FrameworkElement parentView, bool isPrimary)
		{
			mParentView = parentView;
			mIsPrimary = isPrimary;
		}
	}
}
