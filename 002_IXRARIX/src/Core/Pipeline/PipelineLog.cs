using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Immutable;

namespace IXRARIX.Core.Pipeline
{
    /// <summary>
    /// An immutable log of what a pipeline task did. Enumeration gives the latest entry first.
    /// </summary>
    public class PipelineLog : IEnumerable<PipelineLog.Entry>
    {
        /// <summary>
        /// One time-stamped line of the log.
        /// </summary>
        public class Entry
        {
            public Entry(string text)
            {
                Text = text;
            }

            public string Text { get; }
        }

        public static readonly PipelineLog Empty = new PipelineLog(ImmutableStack<Entry>.Empty);

        private readonly ImmutableStack<Entry> mEntries;

        private PipelineLog(ImmutableStack<Entry> entries)
        {
            mEntries = entries;
        }

        /// <summary>
        /// Returns a new log with the line on top, stamped with the time of day.
        /// </summary>
        public PipelineLog Add(string text)
        {
            return new PipelineLog(mEntries.Push(new Entry($"{DateTime.Now:HH:mm:ss.fff} {text}")));
        }

        public IEnumerator<Entry> GetEnumerator() => ((IEnumerable<Entry>)mEntries).GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
