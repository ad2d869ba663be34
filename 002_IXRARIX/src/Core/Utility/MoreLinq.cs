using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.Linq;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// Sequence helpers beyond System.Linq.
    /// </summary>
    public static class MoreLinq
    {
        public static IEnumerable<T> SequenceOne<T>(this T item)
        {
            yield return item;
        }

        public static IEnumerable<T> Enumerate<T>(this T[] items) => items.AsEnumerable();

        /// <summary>
        /// Adds every item, for collections (a set) that have no AddRange of their own.
        /// </summary>
        public static void AddRange<T>(this ICollection<T> collection, IEnumerable<T> items)
        {
            foreach (var item in items)
            {
                collection.Add(item);
            }
        }

        /// <summary>
        /// The head followed by the tail.
        /// </summary>
        public static IEnumerable<T> cons<T>(T head, IEnumerable<T> tail) => head.SequenceOne().Concat(tail);

        /// <summary>
        /// start, start + step, ... up to end, end included when a whole number of steps (within
        /// rounding) reaches it.
        /// </summary>
        public static IEnumerable<double> InclusiveRange_Step(double start, double end, double step)
        {
            if (!(step > 0))
                throw new ArgumentOutOfRangeException(nameof(step), "step must be positive");
            int count = (int)Math.Floor((end - start) / step + 1e-9);
            for (int i = 0; i <= count; i++)
                yield return start + i * step;
        }

        /// <summary>
        /// The first item with the smallest key; throws for an empty sequence.
        /// </summary>
        public static T MinBy<T, TKey>(IEnumerable<T> items, Func<T, TKey> key) where TKey : IComparable<TKey> =>
            items.Aggregate((best, item) => key(item).CompareTo(key(best)) < 0 ? item : best);

        /// <summary>
        /// The first item with the largest key; throws for an empty sequence.
        /// </summary>
        public static T MaxBy<T, TKey>(IEnumerable<T> items, Func<T, TKey> key) where TKey : IComparable<TKey> =>
            items.Aggregate((best, item) => key(item).CompareTo(key(best)) > 0 ? item : best);

        /// <summary>
        /// Every combination that takes one item from each sequence, in order.
        /// </summary>
        public static IEnumerable<IEnumerable<T>> CartesianProduct<T>(IEnumerable<IEnumerable<T>> sequences) =>
            sequences.Aggregate(Enumerable.Empty<T>().SequenceOne(),
                                (products, sequence) => products.SelectMany(product => sequence.Select(item => product.Append(item))));

        public static int MinIndex(this IReadOnlyList<double> values) =>
            Enumerable.Range(0, values.Count).Aggregate((best, i) => values[i] < values[best] ? i : best);

        public static int MaxIndex(this IReadOnlyList<double> values) =>
            Enumerable.Range(0, values.Count).Aggregate((best, i) => values[i] > values[best] ? i : best);

        public static double MinOrZero(this IEnumerable<double> values) => values.DefaultIfEmpty(0).Min();

        public static double MaxOrZero(this IEnumerable<double> values) => values.DefaultIfEmpty(0).Max();

        /// <summary>
        /// The value farthest from zero, with its sign; 0 for an empty sequence.
        /// </summary>
        public static double ExtremeOrZero(this IEnumerable<double> values) =>
            values.Aggregate(0.0, (extreme, v) => Math.Abs(v) > Math.Abs(extreme) ? v : extreme);

        public static ImmutableList<T> ToImmutableOrEmpty<T>(this IEnumerable<T> items) =>
            items == null ? ImmutableList<T>.Empty : items.ToImmutableList();
    }
}
