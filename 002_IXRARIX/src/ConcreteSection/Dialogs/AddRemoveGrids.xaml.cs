/*
 * Lets the user add and remove graphic grids held by GridManager.Manager. On load, the add combo
 * box is filled with the display names of the grid types. The list box is refilled from the
 * manager after every add or remove, so it mirrors the manager's non-null grids. Choosing a combo
 * entry adds a grid at once, and removal works by grid name and never touches the grid at index 0.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using IXRARIX.Core.Interfaces;
using IXRARIX.UI.Graphics.Grids;

namespace IXRARIX.ConcreteSection.Dialogs
{
    public partial class AddRemoveGrids : Window
    {
        /// <summary>
        /// Maps each display name in the combo box back to its grid type. Names must be unique, or
        /// Add throws during load.
        /// </summary>
        Dictionary<string, BaseGrid.ETGraphicGridType> m_gridList =
                new Dictionary<string, BaseGrid.ETGraphicGridType>();

        private void onClose(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
            Close();
        }

        private string getTypeName(BaseGrid.ETGraphicGridType type)
        {
            // Names depend on whether the project's vertical direction is Y, and a null name marks
            // a type that is not offered.
            return BaseGrid.getGridTypeName(type,
                Management.CS.Controller.Project.Criteria.VerticalDirection == Cartesian.Y);
        }

        private void onLoaded(object sender, RoutedEventArgs e)
        {
            m_gridList.Clear();
            setMyGridsListBox();
            // Grid type values 0 through 13 are probed by casting the loop index to the enum.
            int nCount = 14;
            for (int i = 0; i < nCount; i++)
            {
                BaseGrid.ETGraphicGridType type = (BaseGrid.ETGraphicGridType)i;
                string name = getTypeName(type);
                if (name != null)
                {
                    AddComboBox.Items.Add(name);
                    m_gridList.Add(name, type);
                }
            }
            // Setting index 0 raises the selection event, but onAddSelectionChanged ignores index
            // 0, so nothing is added on load.
            AddComboBox.SelectedIndex = 0;
        }

        private void onMyGridsSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Removal is enabled for any multi-selection, or for a single selection other than the
            // first list item.
            RemoveGridButton.IsEnabled = (MyGridsListBox.SelectedItems.Count > 1);
            if (MyGridsListBox.SelectedItems.Count == 1)
            {
                if (MyGridsListBox.SelectedIndex > 0)
                    RemoveGridButton.IsEnabled = true;
            }
        }

        private void onAddSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            string name;
            BaseGrid.ETGraphicGridType type;

            // Index 0 never adds a grid, so the first listed type cannot be added from here.
            if (AddComboBox.SelectedIndex > 0)
            {
                name = AddComboBox.SelectedItem.ToString();
                type = m_gridList[name];

                GridManager.Manager.addGrid(type, name, 24);
                setMyGridsListBox();
            }
        }

        private void onRemoveClicked(object sender, RoutedEventArgs e)
        {
            int     i, nCount;
            BaseGrid g;

            List<string> gridNames = new List<string>();
            foreach (object item in MyGridsListBox.SelectedItems)
            {
                g = item as BaseGrid;
                if (item is BaseGrid)
                    gridNames.Add(g.name());
            }

            // Names are collected first because removing a grid shifts the manager's indices. Each
            // name is then searched afresh from index 1, and only the first matching grid is
            // removed per selected entry.
            foreach (string s in gridNames)
            {
                nCount = GridManager.Manager.gridCount();
                for (i = 1; i < nCount; ++i)
                {
                    g = GridManager.Manager.grid(i);
                    if (g != null)
                    {
                        if (g.name() == s)
                        {
                            GridManager.Manager.removeGrid(i);
                            break;
                        }
                    }
                }
            }
            setMyGridsListBox();
        }

        private void setMyGridsListBox()
        {
            int nCount = GridManager.Manager.gridCount();
            BaseGrid b;
            MyGridsListBox.Items.Clear();

            for (int i = 0; i < nCount; i++)
            {
                b = GridManager.Manager.grid(i);
                if (b != null)
                    MyGridsListBox.Items.Add(b);
            }
        }
    }
}
