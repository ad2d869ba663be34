using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Report;
using IXRARIX.ConcreteSection.Data.Reporting;
using CS = IXRARIX.ConcreteSection.Management.CS;

namespace IXRARIX.ConcreteSection.Dialogs
{
    /// <summary> 
    /// A dialog to retrieve selected information from a report table.
    /// </summary> 
    public partial class MultipleSelectionTableDialog
    {
        #region Public Interface

        /// <summary>
        /// Returns true if the list selected is not empty; Effectively indicating whether the user chose a particular item or canceled.
        /// </summary>
        public bool IsSelectionMade => mOriginalSelection.Count > 0;

        /// <summary>
        /// Constructs an instance of the Multiple Selection Table Dialog.
        /// </summary>
        /// <param name="title">The text the user will see in the Title Bar of the window.  Typically the name of the command that initiated the dialog.</param>
        /// <param name="instructions">The text the user will see as instructions on whe inspector control.  Typically what options make sense to the command.</param>
        /// <param name="table">The <see cref="ReportTable"/> that contains the information from which the user will select.</param>
        /// <param name="originalSelection">The selections to be pre-selected upon loading in the dialog. Each one must be the string of the first value in a row of the report table.</param>
        public MultipleSelectionTableDialog(string title, string instructions, ReportTable table, List<string> originalSelection)
        {
            Debugging.AssertString(title, "title must be provided");
            Debugging.AssertString(instructions, "instructions must be provided");
            Debugging.AssertObject(table, "table must be provided");
            Debugging.AssertObject(originalSelection, "original selection list must be provided");
            // These checks run in debug builds only and do not stop the dialog from being built.
            Debugging.AssertCondition(CS.Controller.IsProjectOpen, "Project must be open");

            InitializeComponent();
            Owner = Application.Current.MainWindow!;
            
            Title = title;
            mInstructions.Content = instructions;

            mReport = new TextReport(CS.Controller.Project, ReportStatus.SystemReport);
            mTable = table;
            // The table is loaded into the report before its rows are read below.
            mReport.SetSingleTable(table, true);

            // The rows must already exist before the table can be turned into a grid source.
            Debugging.CheckCondition(mTable.HaveGeneratedRows);

            // This is the caller's list, not a copy. OKClick overwrites it with the new selection,
            // and Cancel leaves it unchanged.
            mOriginalSelection = originalSelection;

            mDataGrid.SelectionMode = System.Windows.Controls.DataGridSelectionMode.Extended;
            mDataGrid.SelectionUnit = System.Windows.Controls.DataGridSelectionUnit.FullRow;
            mDataGrid.IsReadOnly = true;
            //this is here to reduce the drastically dark selection highlight of inactive cells
            mDataGrid.Resources.Add(SystemColors.InactiveSelectionHighlightBrushKey, Brushes.LightGreen);

            // int.MaxValue is passed so that no rows are dropped from the grid.
            mDataGrid.ItemsSource = mTable.AsDataTable(false, int.MaxValue).DefaultView;

            // Rows are matched by the text in their first column. A row whose first value is empty
            // or not a string is never preselected.
            foreach (System.Data.DataRowView drv in mDataGrid.ItemsSource)
            {
                if (drv is { })
                {
                    var arr = drv.Row.ItemArray;
                    //while loop is not necessary as we know that the first column will be for selection and therefore not sortable.
                    var val = arr[0] as string;
                    // The match is exact and case-sensitive, so a name must equal the first-column
                    // text character for character.
                    if (!string.IsNullOrEmpty(val) && mOriginalSelection.Contains(val))
                    {
                        mDataGrid.SelectedItems.Add(drv);
                    }
                }
            }
        }
        #endregion Public Interface

        #region Private Implementation

        private readonly TextReport mReport;
        private readonly ReportTable mTable;
        readonly List<string> mOriginalSelection;

        private void OKClick(object sender, RoutedEventArgs e)
        {
            // The caller's list is replaced here, so the previous selection is lost once OK is
            // pressed.
            mOriginalSelection.Clear();
            foreach (System.Data.DataRowView row in mDataGrid.SelectedItems)
            {
                if (row is { })
                {
                    var arr = row.Row.ItemArray;
                    var val = arr[0] as string;
                    // Selected rows without string text in the first column are skipped, so the
                    // result can hold fewer items than were selected.
                    if (val != null)
                    {
                        mOriginalSelection.Add(val);
                    }
                }
            }

            DialogResult = true;
            Close();
        }

        private void CancelClick(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            Close();
        }
        #endregion Private Implementation
    }
}
