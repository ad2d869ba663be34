using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.Core.Interfaces;

namespace IXRARIX.Data.Management
{
    /// <summary>
    /// The objects of one type in the project: it names new objects, checks them against each
    /// other, applies modifications from templates and saves them. An object deleted from the
    /// project leaves its collection.
    /// </summary>
    public abstract class ManagingCollection<T> : IReadOnlyList<T>, IManagingCollection where T : BaseData, new()
    {
        private readonly List<T> mItems = new List<T>();
        private readonly string mTypeName;
        private string mNamePrefix;

        protected ManagingCollection(string typeName)
        {
            mTypeName = typeName;
        }

        protected abstract string DefaultPrefix { get; }

        /// <summary>
        /// Checks one object against another of the collection; null when they may stand together.
        /// </summary>
        protected abstract string Validate(T iObject, T jObject);

        #region Names

        public string NamePrefix
        {
            get { return mNamePrefix ?? DefaultPrefix; }
            set { mNamePrefix = value; }
        }

        /// <summary>
        /// The largest number that follows prefix in a name of the collection, 0 when none.
        /// Example: with B1, B7 and Bx, the prefix B gives 7.
        /// </summary>
        public int MaxNameIndex(string prefix)
        {
            int max = 0;
            foreach (var item in mItems)
            {
                var name = item.Name ?? string.Empty;
                if (name.StartsWith(prefix, StringComparison.OrdinalIgnoreCase)
                    && int.TryParse(name.Substring(prefix.Length), out int index) && index > max)
                {
                    max = index;
                }
            }
            return max;
        }

        public string NextName() => NamePrefix + (MaxNameIndex(NamePrefix) + 1);

        /// <summary>
        /// True when no two objects have the same name (case ignored).
        /// </summary>
        public bool NamesAreValid()
        {
            return mItems.Select(i => (i.Name ?? string.Empty).ToLowerInvariant()).Distinct().Count() == mItems.Count;
        }

        #endregion

        #region Validation

        public Type DataType => typeof(T);

        /// <summary>
        /// Checks a new object: its own rules, then against every object of the collection.
        /// </summary>
        public string Validate(T newObject) => Validate(newObject, Enumerable.Empty<T>());

        private string Validate(T candidate, IEnumerable<T> skip)
        {
            var error = candidate.IsValid();
            foreach (var other in mItems)
            {
                if (error != null)
                    break;
                if (!ReferenceEquals(other, candidate) && !skip.Contains(other))
                    error = Validate(candidate, other);
            }
            return error;
        }

        public string IsValid()
        {
            for (int i = 0; i < mItems.Count; i++)
            {
                var error = mItems[i].IsValid();
                for (int j = i + 1; j < mItems.Count && error == null; j++)
                    error = Validate(mItems[i], mItems[j]);
                if (error != null)
                    return mTypeName + " " + mItems[i].Name + ": " + error;
            }
            return null;
        }

        #endregion

        #region Add, modify, remove

        public void Add(T item)
        {
            mItems.Add(item);
            item.PrivateProjectSetCollection(() => mItems.Remove(item));
        }

        /// <summary>
        /// Adds a valid object and records it in change; an invalid one sets the error instead.
        /// </summary>
        public void Add(T item, Change change)
        {
            change.ErrorMsg = Validate(item);
            if (change.ErrorMsg == null)
            {
                Add(item);
                change.Add(item);
            }
        }

        /// <summary>
        /// Takes item out and records the removal; false when item was not in the collection.
        /// </summary>
        public bool Remove(T item, Change change)
        {
            if (!mItems.Remove(item))
                return false;
            change.Remove(item);
            return true;
        }

        public void Clear() => mItems.Clear();

        /// <summary>
        /// The template is checked against every other object; when it passes, the original takes
        /// its values and is recorded as modified.
        /// </summary>
        public virtual void Modify(T original, T template, Change change)
        {
            change.ErrorMsg = Validate(template, new[] { original });
            if (change.ErrorMsg == null)
            {
                original.PrivateProjectAssignment(template);
                change.Modify(original);
            }
        }

        /// <summary>
        /// All templates are checked first, against the objects that stay and against each other;
        /// only when every one passes are they all applied.
        /// </summary>
        public virtual void Modify(ModificationSet<T> data, Change change)
        {
            var originals = data.Select(d => d.Original).ToList();
            var templates = data.Select(d => d.Template).ToList();
            for (int i = 0; i < templates.Count && change.ErrorMsg == null; i++)
            {
                change.ErrorMsg = Validate(templates[i], originals);
                for (int j = i + 1; j < templates.Count && change.ErrorMsg == null; j++)
                    change.ErrorMsg = Validate(templates[i], templates[j]);
            }

            if (change.ErrorMsg == null)
            {
                foreach (var d in data)
                {
                    d.Original.PrivateProjectAssignment(d.Template);
                    change.Modify(d.Original);
                }
            }
        }

        #endregion

        #region Persistence

        public void Write(BinaryWriter stream)
        {
            stream.Write(mItems.Count);
            foreach (var item in mItems)
                item.Write(stream);
        }

        /// <summary>
        /// Replaces the content by the objects read; each is registered in project so later
        /// objects can refer to it by ID.
        /// </summary>
        public void Read(BinaryReader stream, IReadReference project)
        {
            Clear();
            int count = stream.ReadInt32();
            for (int i = 0; i < count; i++)
            {
                var item = new T();
                item.Read(stream, project);
                project.SetObject(item);
                Add(item);
            }
        }

        #endregion

        #region IReadOnlyList

        public int Count => mItems.Count;

        public T this[int index] => mItems[index];

        public IEnumerator<T> GetEnumerator() => mItems.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => mItems.GetEnumerator();

        #endregion
    }
}
