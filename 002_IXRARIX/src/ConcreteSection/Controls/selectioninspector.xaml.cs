/*
 * Abstract panel that shows one of several inspectors for the current selection, with a drop-down
 * to choose between them. Subclasses supply the factories and the text for the drop-down row, and
 * the inspectors the factories return are cached in mCachedInspectors. The drop-down lives in a
 * SingleInspector over the nested UISelection, whose options are the cached headings and whose
 * setter swaps the inspector held by mInspectorControl. OnChange rebuilds the cache on selection
 * or project changes; otherwise each cached inspector handles the change, and those that decline
 * it are dropped.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Graphics;
using IXRARIX.ConcreteSection.Inspectors;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;
using IXRARIX.UI.Inspector;

namespace IXRARIX.ConcreteSection.Controls
{
    public abstract partial class SelectionInspector : UserControl
    {
        /// <summary>
        /// Inspectors offered in the drop-down, in factory order; cleared when no project is open.
        /// </summary>
        private List<BaseInspector> mCachedInspectors;

        protected abstract string DisplayName { get; }
        protected abstract string Category { get; }
        protected abstract string Description { get; }
        /// <summary>
        /// A factory may return null to leave its inspector out of the list.
        /// </summary>
        protected abstract IEnumerable<Func<BaseInspector>> InspectorFactories { get; }

        #region Constructors
        public SelectionInspector()
        {
            mCachedInspectors = new List<BaseInspector>();

            this.InitializeComponent();
            // The selector row edits UISelection, which reads and writes this control's state
            // through mParent.
            mSelectionInspector.Inspector = new SingleInspector(new UISelection(this));
        }

        private class UISelection : UIObject
        {
            private SelectionInspector mParent;

            public UISelection(SelectionInspector parent)
            {
                mParent = parent;
            }

            [StringComboBox]
            public string SelectedInspector
            {
                // The shown value is the heading of whichever inspector mInspectorControl
                // currently holds.
                get { return mParent.mCurrentInspector?.Heading; }
                set 
                {
                    // Picks the first cached inspector with that heading, so duplicate headings
                    // select the earlier one; an unknown heading or the current inspector's
                    // heading leaves the display unchanged.
                    var ins = mParent.mCachedInspectors.FirstOrDefault(i => i.Heading == value);
                    if (ins != null && ins != mParent.mCurrentInspector)
                        mParent.mCurrentInspector = ins;
                }
            }

            public override IReadOnlyList<string> StringDropDownOptions(string propertyName)
            {
                return mParent.mCachedInspectors.Select(insp => insp.Heading).ToList();
            }

            public override string DisplayName(string propertyName) { return mParent.DisplayName; }
            public override string Category(string propertyName) { return mParent.Category; }
            public override string Description(string propertyName) { return mParent.Description; }
        }
        #endregion

        public void OnChange(Change change)
        {
            if (Controller.IsProjectOpen)
            {
                // A full rebuild also happens whenever no inspector is shown, which covers the
                // first change after a project opens and a list that RebuildOrRefresh has emptied.
                if (FirstChangeWithProjectOpen || change.Type == ChangeType.Selection || change.Type == ChangeType.Project)
                {
                    mCachedInspectors = CreateInspectors();
                    mCurrentInspector = mCachedInspectors.FirstOrDefault();
                }
                else RebuildOrRefresh(change);
                // The selector row is refreshed after either path so that its drop-down lists the
                // current headings.
                mSelectionInspector.Inspector.Refresh();
            }
            else
            {
                mCurrentInspector = null;
                mCachedInspectors.Clear();
            }
        }

        private void RebuildOrRefresh(Change change)
        {
            var modified = false;
            // Walks backwards so RemoveAt does not shift inspectors not yet visited; an inspector
            // whose HandleChange returns false is dropped.
            for (var i = mCachedInspectors.Count - 1; i >= 0; i--)
                if (!mCachedInspectors[i].HandleChange(change))
                {
                    modified = true;
                    mCachedInspectors.RemoveAt(i);
                }
            // If any inspector was dropped, the first remaining one is shown, even when the
            // current one survived.
            if (modified)
                mCurrentInspector = mCachedInspectors.FirstOrDefault();
        }

        private Inspector mCurrentInspector
        {
            // Backed by the inspector control rather than a field, and every assignment refreshes
            // the newly set inspector.
            get => mInspectorControl.Inspector;
            set
            {
                mInspectorControl.Inspector = value;
                mInspectorControl.Inspector?.Refresh();
            }
        }


        private bool FirstChangeWithProjectOpen => mCurrentInspector == null;

        private List<BaseInspector> CreateInspectors()
        {
            return InspectorFactories.Select(f => f.Invoke()).Where(ins => ins != null).ToList();
        }
    }
}
