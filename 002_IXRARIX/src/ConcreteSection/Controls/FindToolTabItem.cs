using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Controls;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.Data;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Controls
{
    /// <summary>
    /// One tab of the Find tool: a report table's generated rows in a grid. Choosing rows selects
    /// their objects in the project; a selection made elsewhere is shown on the rows.
    /// </summary>
    public class FindToolTabItem : TabItem
    {
        private readonly TabControl mOwner;
        private ITextReport mReport;
        private bool mSettingSelection;
        private DataTable mRows;

        public FindToolTabItem(TabControl owner, IReportTable table, bool editable)
        {
            mOwner = owner;
            Table = table;
            Header = table.Title;
            DataGrid = new DataGrid
            {
                IsReadOnly = !editable,
                AutoGenerateColumns = true,
                SelectionMode = DataGridSelectionMode.Extended,
                SelectionUnit = DataGridSelectionUnit.FullRow,
                CanUserAddRows = false,
                CanUserDeleteRows = false,
            };
            DataGrid.SelectionChanged += OnGridSelectionChanged;
            Content = DataGrid;
        }

        public IReportTable Table { get; }

        public DataGrid DataGrid { get; }

        /// <summary>
        /// The report whose filters and cases the table's rows are generated under.
        /// </summary>
        public void SetReport(ITextReport report)
        {
            mReport = report;
        }

        /// <summary>
        /// Shows the table's generated rows (the Find tool generates them first) and marks the
        /// selected objects' rows.
        /// </summary>
        public void ShowActive()
        {
            Header = Table.Title;
            if (!Table.HaveGeneratedRows && mReport != null)
                Table.Generate(mReport);
            mRows = Table.AsDataTable(false, int.MaxValue);
            DataGrid.ItemsSource = mRows?.DefaultView;
            ExternalSelectionChange();
        }

        /// <summary>
        /// The project's selection changed: the rows of the selected objects are selected.
        /// </summary>
        public void ExternalSelectionChange()
        {
            if (!Table.HaveGeneratedRows || mRows == null)
                return;
            mSettingSelection = true;
            try
            {
                DataGrid.SelectedItems.Clear();
                foreach (DataRowView item in DataGrid.Items.OfType<DataRowView>())
                {
                    if (Source(item) is BaseData data && data.IsSelected)
                        DataGrid.SelectedItems.Add(item);
                }
            }
            finally
            {
                mSettingSelection = false;
            }
        }

        private void OnGridSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (mSettingSelection || !ReferenceEquals(mOwner.SelectedItem, this) || !Table.HaveGeneratedRows || mRows == null)
                return;
            var selected = new List<BaseData>();
            foreach (DataRowView item in DataGrid.SelectedItems.OfType<DataRowView>())
            {
                if (Source(item) is BaseData data && !selected.Contains(data))
                    selected.Add(data);
            }
            CS.Controller.ChangeSelection(selected);
        }

        /// <summary>
        /// The object a grid row was generated from; the grid may be sorted, so the row is found
        /// by its place in the generated table.
        /// </summary>
        private object Source(DataRowView item)
        {
            int index = mRows.Rows.IndexOf(item.Row);
            var rows = Table.GeneratedRows;
            return index >= 0 && index < rows.Count ? rows[index].Source : null;
        }
    }
}
