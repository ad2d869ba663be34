// Stand-in for Gigasoft ProEssentials' chart data arrays, indexed [subset, point].
namespace Gigasoft.ProEssentials
{
	public class PeDataArray
	{
		private readonly PeArray<PeArray<float>> mSubsets = new PeArray<PeArray<float>>();

		public float this[int subset, int point]
		{
			get => mSubsets[subset]?[point] ?? 0;
			set
			{
				if (mSubsets[subset] == null)
				{
					mSubsets[subset] = new PeArray<float>();
				}
				mSubsets[subset][point] = value;
			}
		}
	}
}
