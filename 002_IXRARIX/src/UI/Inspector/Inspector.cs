using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using IXRARIX.Data;

namespace IXRARIX.UI.Inspector
{
    /// <summary>
    /// What a property inspector shows and edits: the rows of one or more UIObjects. With several
    /// objects only the properties all of them show are listed, each row showing the common value
    /// (or nothing where they differ) and an edit going to every object. The InspectorControl draws
    /// the rows; this class holds no WPF type.
    /// </summary>
    public abstract class Inspector
    {
        #region Fields
        private List<IXRARIXPropertyInfo> mItems;
        #endregion

        #region Properties
        protected abstract IEnumerable<UIObject> Objects { get; }

        /// <summary>
        /// The rows to show, built on first use after each refresh.
        /// </summary>
        public IReadOnlyList<IXRARIXPropertyInfo> Items => mItems ?? (mItems = InspectorItems());

        /// <summary>
        /// What is inspected: the DisplayName of the objects' class, with the count when there are
        /// several.
        /// </summary>
        public virtual string Heading
        {
            get
            {
                var objects = Objects.ToList();
                if (objects.Count == 0)
                {
                    return string.Empty;
                }
                var type = objects[0].GetType();
                var name = type.GetCustomAttribute<DisplayNameAttribute>()?.DisplayName ?? type.Name;
                return objects.Count > 1 ? string.Format("{0} ({1})", name, objects.Count) : name;
            }
        }

        /// <summary>
        /// Whether a category's rows start out shown, as the first object says.
        /// </summary>
        public bool CategoryStartsExpanded(string categoryName)
        {
            return Objects.FirstOrDefault()?.CategoryStartsExpanded(categoryName) ?? true;
        }
        #endregion

        #region Events
        /// <summary>
        /// Raised when the rows or their values have changed and are to be drawn again.
        /// </summary>
        public event EventHandler ItemsChanged;
        #endregion

        #region Methods
        /// <summary>
        /// The visible rows of the first object that every other object also shows, in the first
        /// object's order.
        /// </summary>
        protected virtual List<IXRARIXPropertyInfo> InspectorItems()
        {
            var objects = Objects.ToList();
            foreach (var obj in objects)
            {
                obj.CategoriesInvalid = OnCategoriesInvalid;
            }

            var rows = objects.Select(o => o.BrowsableProperties().Where(p => p.IsVisible).ToList()).ToList();
            if (rows.Count == 0)
            {
                return new List<IXRARIXPropertyInfo>();
            }
            if (rows.Count == 1)
            {
                return rows[0];
            }

            var items = new List<IXRARIXPropertyInfo>();
            foreach (var row in rows[0])
            {
                var same = rows.Skip(1).Select(r => r.FirstOrDefault(row.IsSameProperty)).ToList();
                if (same.All(p => p != null))
                {
                    items.Add(new MultiplePropertyInfo(new[] { row }.Concat(same).ToList()));
                }
            }
            return items;
        }

        /// <summary>
        /// Values the inspector works out itself (totals and the like) are brought up to date here.
        /// </summary>
        protected virtual void RefreshInspectorLevelItems()
        {
        }

        /// <summary>
        /// Reads the objects again: rows may appear or go as values change.
        /// </summary>
        public void Refresh()
        {
            RefreshInspectorLevelItems();
            mItems = null;
            ItemsChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// The set of objects, categories or rows has changed.
        /// </summary>
        protected void OnCategoriesInvalid()
        {
            mItems = null;
            ItemsChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// Called after an edit was written to the objects; derived inspectors send the objects'
        /// pending changes on from here. By default the rows are read again.
        /// </summary>
        public virtual void OnObjectsModified()
        {
            Refresh();
        }

        /// <summary>
        /// Opens the editor dialog of a dialog row: the first object's, for the row with the
        /// property's name.
        /// </summary>
        public virtual void ShowDialog(string propertyName)
        {
            Items.FirstOrDefault(i => i.ID == propertyName)?.ShowDialog();
            Refresh();
        }

        /// <summary>
        /// Writes an edit from the inspector: the row reads typed text for a number and, when it
        /// can't (or the object refuses it with an ArgumentException), nothing is written and the
        /// message is returned. After a write the objects are told (OnObjectsModified); null is
        /// returned.
        /// </summary>
        public string SetValue(IXRARIXPropertyInfo item, object value)
        {
            if (item.IsPropertyReadOnly)
            {
                return item.DisplayName + " can't be changed.";
            }

            try
            {
                item.SetValue(value);
            }
            catch (ArgumentException ex)
            {
                return ex.Message;
            }
            catch (TargetInvocationException ex) when (ex.InnerException is ArgumentException)
            {
                return ex.InnerException.Message;
            }
            OnObjectsModified();
            return null;
        }
        #endregion
    }
}
