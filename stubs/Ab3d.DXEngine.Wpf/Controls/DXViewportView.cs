// Stand-in for Ab3d DXEngine's DXViewportView: a plain WPF host of the Viewport3D given as its
// content, which WPF renders itself (no DirectX; DXScene stays null).
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace Ab3d.DirectX.Controls
{
	public class DXViewportView : ContentControl, IDisposable
	{
		public DXScene DXScene => null;

		/// <summary>Redraws the hosted viewport.</summary>
		public void Update()
		{
			(Content as UIElement)?.InvalidateVisual();
			InvalidateVisual();
		}

		/// <summary>
		/// The hosted viewport rendered at width x height device-independent units and the given
		/// resolution; the antialiasing level is WPF's own here.
		/// </summary>
		public BitmapSource RenderToBitmap(int width, int height, int antialiasingLevel, double dpiX, double dpiY)
		{
			var bitmap = new RenderTargetBitmap((int)Math.Ceiling(width * dpiX / 96), (int)Math.Ceiling(height * dpiY / 96),
				dpiX, dpiY, PixelFormats.Pbgra32);
			bitmap.Render(Content as Visual ?? this);
			return bitmap;
		}

		public void Dispose()
		{
			Content = null;
		}
	}
}
