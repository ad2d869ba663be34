/*
 * A GraphicObjectLayer subclass whose only member is a private filter-change handler with an empty
 * body.
 */
using IXRARIX.UI.Graphics;
using System.ComponentModel;

namespace IXRARIX.ConcreteSection.Graphics.Layers.Model
{
	public class ColumnLineLayer : GraphicObjectLayer
	{
		# region Controller Notifications - Hear about the things that happens.
		private void Filter_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
		}
		# endregion
	}
}
