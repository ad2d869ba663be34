// Stand-in for Ab3d PowerToys' LinesUpdater, which re-meshes screen-space 3D lines after a camera
// change. The program draws its lines as its own WPF geometry and registers none here, so a
// refresh has nothing to update.
namespace Ab3d.Utilities
{
	public class LinesUpdater
	{
		public static LinesUpdater Instance { get; } = new LinesUpdater();

		private LinesUpdater()
		{
		}

		public void Refresh(bool forceUpdate)
		{
		}
	}
}
