// Stand-in for Gigasoft ProEssentials' Pe3doWpf (3D graph control): keeps what the program sets;
// no chart renderer.
namespace Gigasoft.ProEssentials
{
	public class Pe3doWpf : PeControlBase
	{
	}
}
