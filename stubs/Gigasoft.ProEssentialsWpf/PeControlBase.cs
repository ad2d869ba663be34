// Stand-in for what Gigasoft ProEssentials' WPF chart controls share: the property groups the
// program sets and reads back, and the last mouse position. No chart is drawn.
using System.Windows.Controls;
using System.Windows.Input;

namespace Gigasoft.ProEssentials
{
	public abstract class PeControlBase : Control
	{
		protected PeControlBase()
		{
			ResetProperties();
		}

		public PeAnnotation PeAnnotation { get; private set; }
		public PeColor PeColor { get; private set; }
		public PeConfigure PeConfigure { get; private set; }
		public PeData PeData { get; private set; }
		public PeFont PeFont { get; private set; }
		public PeFunction PeFunction { get; private set; }
		public PeGrid PeGrid { get; private set; }
		public PeLegend PeLegend { get; private set; }
		public PePlot PePlot { get; private set; }
		public PeSpecial PeSpecial { get; private set; }
		public PeString PeString { get; private set; }
		public PeUserInterface PeUserInterface { get; private set; }

		public void Invalidate()
		{
			InvalidateVisual();
		}

		internal void ResetProperties()
		{
			PeAnnotation = new PeAnnotation();
			PeColor = new PeColor();
			PeConfigure = new PeConfigure();
			PeData = new PeData();
			PeFont = new PeFont();
			PeFunction = new PeFunction(this);
			PeGrid = new PeGrid();
			PeLegend = new PeLegend();
			PePlot = new PePlot();
			PeSpecial = new PeSpecial();
			PeString = new PeString();
			PeUserInterface = new PeUserInterface();
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			// Class handlers run before the program's MouseMove handlers, so they read this move.
			PeUserInterface.Cursor.LastMouseMove = e.GetPosition(this);
			base.OnMouseMove(e);
		}
	}
}
