/*
 * A GraphicObjectLayer subclass whose only member is a private filter-change handler with an empty
 * body.
 */
using System.ComponentModel;

using IXRARIX.UI.Graphics;

namespace IXRARIX.ConcreteSection.Graphics.Layers.Model
{
	public class ReinforcementLayer : GraphicObjectLayer
	{
		# region Controller Notifications - Hear about the things that happens.
		private void Filter_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
		}
		# endregion
	}
}
