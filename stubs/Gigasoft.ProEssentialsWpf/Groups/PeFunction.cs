// Stand-in for Gigasoft ProEssentials' PeFunction group: the chart's actions. Resets restore the
// property groups; a redraw invalidates the control; the image is the control as drawn; hot
// spots find nothing, as no chart is drawn; the customize dialog has no chart settings to show.
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Gigasoft.ProEssentials.Enums;
using Gigasoft.ProEssentials.Structs;

namespace Gigasoft.ProEssentials
{
	public class PeFunction
	{
		public class ImageGroup
		{
			private readonly PeControlBase mOwner;

			internal ImageGroup(PeControlBase owner)
			{
				mOwner = owner;
			}

			public int DpiX { get; set; } = 96;
			public int DpiY { get; set; } = 96;

			/// <summary>Puts the chart, drawn into width x height pixels, on the clipboard.</summary>
			public void BitmapToClipboard(int width, int height)
			{
				var visual = new DrawingVisual();
				using (DrawingContext dc = visual.RenderOpen())
				{
					dc.DrawRectangle(new VisualBrush(mOwner), null, new Rect(0, 0, width, height));
				}
				var bitmap = new RenderTargetBitmap(width, height, 96, 96, PixelFormats.Pbgra32);
				bitmap.Render(visual);
				Clipboard.SetImage(bitmap);
			}
		}

		private readonly PeControlBase mOwner;
		private HotSpotData mHotSpot;

		internal PeFunction(PeControlBase owner)
		{
			mOwner = owner;
			Image = new ImageGroup(owner);
		}

		public ImageGroup Image { get; }

		/// <summary>Every property group back to its defaults.</summary>
		public void Reset()
		{
			mOwner.ResetProperties();
		}

		public void Reinitialize()
		{
			mOwner.InvalidateVisual();
		}

		public void ReinitializeResetImage()
		{
			mOwner.InvalidateVisual();
		}

		/// <summary>The chart's own settings dialog; with no chart here, nothing is shown.</summary>
		public void ShowCustomizeDialog()
		{
		}

		public void GetHotSpot()
		{
			Point p = mOwner.PeUserInterface.Cursor.LastMouseMove;
			GetHotSpot((int)p.X, (int)p.Y);
		}

		public void GetHotSpot(int x, int y)
		{
			mHotSpot = new HotSpotData { Type = HotSpotType.None };
		}

		public HotSpotData GetHotSpotData()
		{
			return mHotSpot;
		}
	}
}
