/*
 * Sets up the area layer with two child groups: one for vertex visuals, shown while the model
 * filter's ShowAreaVertices is on, and one for area boundaries. The constructor installs this
 * layer's methods as the Vertex and Area visual factories, so each new vertex or area gets a
 * visual placed in the matching group. When the model filter reports an AreaSnapPoints change,
 * every AreaVisual in the boundary group refreshes its snap points.
 */
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.UI.Graphics;
using IXRARIX.ConcreteSection.Graphics.Objects.DataVisuals.Model;
using System.ComponentModel;
using System.Windows.Media.Media3D;

namespace IXRARIX.ConcreteSection.Graphics.Layers.Model
{
	public class AreaLayer : GraphicObjectLayer
	{
		public readonly GraphicObjectLayer VertexGroup;
		public readonly GraphicObjectLayer AreasGroup;

		/// <summary>
		/// Vertices and areas make their visuals in this layer's groups; the vertex group shows
		/// while the model filter shows area vertices.
		/// </summary>
		public AreaLayer(GraphicObjectLayer parent)
			: base("Areas", parent)
		{
			VertexGroup = new GraphicObjectLayer("Vertices", this, Filters.ModelFilter.Filter, nameof(Filters.ModelFilter.ShowAreaVertices));
			AreasGroup = new GraphicObjectLayer("Area Boundaries", this);
			AddChildLayer(VertexGroup);
			AddChildLayer(AreasGroup);
			VertexGroup.UpdateVisibility();
			AreasGroup.UpdateVisibility();
			Filters.ModelFilter.Filter.PropertyChanged += Filter_PropertyChanged;
			// The factories are static members of Vertex and Area, so the AreaLayer constructed
			// last decides where all new visuals go.
			Vertex.GraphicsFactory = MakeVertexVisual;
			Area.GraphicsFactory = MakeAreaVisual;
		}
		#region Controller Notifications - Hear about the things that happens.
		private void Filter_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName == "AreaSnapPoints")
			{
				foreach (Visual3D areaVis in AreasGroup.Children)
				{
					if (areaVis is AreaVisual)
					{
						((AreaVisual)areaVis).UpdateSnapPoints();
					}
				}
			}
		}
		#endregion
		private void MakeVertexVisual(Vertex v)
		{
			v.SetVisual(new VertexVisual(v, VertexGroup));
		}
		private void MakeAreaVisual(Area a)
		{
			a.SetVisual(new AreaVisual(a, AreasGroup));
		}
	}
}
