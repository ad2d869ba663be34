using System.Collections.Generic;
using System.Windows;
using IXRARIX.ConcreteSection.Data.Results;
using System;
using IXRARIX.Data;

namespace IXRARIX.ConcreteSection.Dialogs
{
    /// <summary>
    /// Provides a generic way to display a list of items for validation with the user if they are appropriate to the list.
    /// WPF's ListBox is very efficient in this task, however it is not very intuitive for the user; Therefore, this simple solution was developed.
    /// Use the dialog and return the set of items that the user selects from the generic list.
    /// </summary>
    public partial class MultipleSelectionListDialog
    {
        private readonly List<string> mSelectedObjects;

        /// <summary>
        /// Returns true if the list selected is not empty; Effectively indicating whether the user chose a particular item or canceled.
        /// </summary>
        public bool IsSelectionMade => mSelectedObjects.Count > 0;

        /// <summary>
        /// Creates a new one.
        /// </summary>
        public MultipleSelectionListDialog(Window parent, IReadOnlyList<Object> fullList, List<string> selectionList, string listName)
        {
            InitializeComponent();
            Owner = parent;

            // This is the caller's own list, not a copy. It is refilled only in OnOK, so it serves
            // as both input and output.
            mSelectedObjects = selectionList;

            // Only BaseData names and ResultCase full names are listed; items of any other type
            // are skipped without notice.
            foreach (Object item in fullList)
            {
                if (item is BaseData data)
                {
                    mList.Items.Add(data.Name);
                }
                else if (item is ResultCase resultCase)
                {
                    mList.Items.Add(resultCase.FullName);
                }
            }

            foreach (string item in selectionList)
            {
                // Preselected names that aren't in the list are ignored.
                if (mList.Items.Contains(item))
                {
                    mList.SelectedItems.Add(item);
                }
            }

            mNameText.Content = listName;
            Title = @"Select from the list";
        }

        private void OnCancel(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            Close();
        }

        private void OnOK(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
            // The list is cleared only on OK. After Cancel the caller's list still holds the
            // preselection, so IsSelectionMade can be true then.
            mSelectedObjects.Clear();

            foreach (string item in mList.SelectedItems)
            {
                mSelectedObjects.Add(item);
            }

            Close();
        }
    }
}
