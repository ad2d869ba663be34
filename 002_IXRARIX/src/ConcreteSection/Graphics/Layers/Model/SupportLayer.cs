using IXRARIX.UI.Graphics;
using IXRARIX.ConcreteSection.Management.CS;

namespace IXRARIX.ConcreteSection.Graphics.Layers.Model
{
	/// <summary>
	/// Layer for supports with no behaviour of its own.
	/// </summary>
	public class SupportLayer : GraphicObjectLayer
	{
	}
}
