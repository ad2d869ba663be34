// Stand-in for Gigasoft ProEssentials' PesgoWpf (scientific graph control): keeps what the program
// sets; no chart renderer.
namespace Gigasoft.ProEssentials
{
	public class PesgoWpf : PeControlBase
	{
	}
}
