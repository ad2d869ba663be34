// Stand-in for Ab3d DXEngine's DXScene, the DirectX scene behind a DXViewportView. The stand-in
// has no DirectX device, so a DXViewportView never holds one (its DXScene stays null).
namespace Ab3d.DirectX
{
	public class DXScene
	{
		public ICamera Camera { get; }
	}
}
