// Stand-in for the indexed property arrays of Gigasoft ProEssentials: keeps what is set at each
// index, growing as indexed; an index never set reads as the default.
using System.Collections.Generic;

namespace Gigasoft.ProEssentials
{
	public class PeArray<T>
	{
		private readonly List<T> mItems = new List<T>();

		public T this[int index]
		{
			get => index < mItems.Count ? mItems[index] : default;
			set
			{
				while (mItems.Count <= index)
				{
					mItems.Add(default);
				}
				mItems[index] = value;
			}
		}

		public void Clear()
		{
			mItems.Clear();
		}

		public void CopyFrom(T[] values)
		{
			mItems.Clear();
			mItems.AddRange(values);
		}
	}
}
