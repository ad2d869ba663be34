// Stand-in for Ab3d PowerToys' ShowCameraLightType: whether the camera adds its own light. The
// stand-in camera never adds one; the program asks for Never.
namespace Ab3d.Common.Cameras
{
	public enum ShowCameraLightType
	{
		Never,
	}
}
