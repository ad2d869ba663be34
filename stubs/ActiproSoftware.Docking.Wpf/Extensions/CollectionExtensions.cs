// Stand-in for the Actipro collection extension the program calls (AddRange on a collection
// such as an ObservableCollection).
using System.Collections.Generic;

namespace ActiproSoftware.Windows.Extensions
{
	public static class CollectionExtensions
	{
		public static void AddRange<T>(this ICollection<T> collection, IEnumerable<T> items)
		{
			foreach (T item in items)
			{
				collection.Add(item);
			}
		}
	}
}
