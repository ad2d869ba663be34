// Stand-in for Ab3d DXEngine's scene camera: recomputes its matrices from the WPF camera.
namespace Ab3d.DirectX
{
	public interface ICamera
	{
		void Update(bool forceMatrixRefresh);
	}
}
