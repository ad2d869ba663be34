/*
 * Fills a list of check boxes from the active report and sends each user action back as a report
 * command on the controller: a tick adds or removes a table, a chosen row selects one, and Up/Down
 * rearrange the included order. Nothing in the list is changed in place. The list is rebuilt from
 * the report on load and on the change messages listed in OnChange. The mFilling flag keeps the
 * rebuild's own selection events from being sent back as choices.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Controls
{
    /// <summary>
    /// The Report Tables tab: every table the active report can hold, ticked when the report
    /// includes it. Ticking adds a table, unticking removes it, choosing one makes it the selected
    /// table, and Up/Down move an included table in the report's order.
    /// </summary>
    public class ReportTablesInspector : UserControl
    {
        /// <summary>
        /// Each ListBoxItem and the CheckBox inside it both carry the table in Tag, so the tick,
        /// selection and move handlers reach the table without a lookup.
        /// </summary>
        private readonly ListBox mList = new ListBox();
        /// <summary>
        /// True only while Fill runs, because clearing the list and restoring its selection raise
        /// SelectionChanged, which must not become a SetActiveReportTable command.
        /// </summary>
        private bool mFilling;

        public ReportTablesInspector()
        {
            var up = new Button { Content = "Up", Margin = new Thickness(2), Padding = new Thickness(8, 1, 8, 1) };
            var down = new Button { Content = "Down", Margin = new Thickness(2), Padding = new Thickness(8, 1, 8, 1) };
            up.Click += (s, e) => Move(-1);
            down.Click += (s, e) => Move(1);
            var buttons = new StackPanel { Orientation = Orientation.Horizontal };
            buttons.Children.Add(up);
            buttons.Children.Add(down);
            DockPanel.SetDock(buttons, Dock.Bottom);
            var dock = new DockPanel();
            dock.Children.Add(buttons);
            dock.Children.Add(mList);
            Content = dock;
            mList.SelectionChanged += OnSelectionChanged;
            // Filling on load picks up a report that existed before the tab was first shown, since
            // OnChange only fills on later messages.
            Loaded += (s, e) => Fill();
        }

        public void OnChange(Change change)
        {
            // Only these messages can change which tables exist, which are included, their order
            // or the selected one; the others leave the list as it is.
            switch (change.Type)
            {
                case ChangeType.Project:
                case ChangeType.ReportCreated:
                case ChangeType.ReportTables:
                case ChangeType.ReportTableSelect:
                case ChangeType.AnalysisDone:
                    Fill();
                    break;
            }
        }

        /// <summary>
        /// Null when no project is open, so Fill, OnSelectionChanged and Move all treat that case
        /// as having no report.
        /// </summary>
        private static ITextReport Report => CS.Controller.IsProjectOpen ? CS.Controller.ActiveTextReport : null;

        /// <summary>
        /// The included tables in report order, then the others.
        /// </summary>
        private void Fill()
        {
            mFilling = true;
            mList.Items.Clear();
            ITextReport report = Report;
            if (report != null)
            {
                var included = report.IncludedTables;
                // An available table is skipped when an included table has the same runtime type,
                // so matching is by type, not by object; e.g. included [B, A] and available [A2,
                // B2, C2] list B, A, C2.
                foreach (IReportTable table in included.Concat(report.AvailableTables.Where(t => !included.Any(i => i.GetType() == t.GetType()))))
                {
                    var box = new CheckBox { Content = table.Title, ToolTip = table.Description, IsChecked = included.Contains(table), Tag = table };
                    box.Click += OnTicked;
                    var item = new ListBoxItem { Content = box, Tag = table };
                    mList.Items.Add(item);
                    // This runs while mFilling is set, so restoring the highlight sends no
                    // command.
                    if (ReferenceEquals(table, report.SelectedTable))
                        mList.SelectedItem = item;
                }
            }
            mFilling = false;
        }

        /// <summary>
        /// Click is raised only by the user, not when Fill sets IsChecked, so building the list
        /// adds and removes nothing.
        /// </summary>
        private void OnTicked(object sender, RoutedEventArgs e)
        {
            var box = (CheckBox)sender;
            var table = (IReportTable)box.Tag;
            if (box.IsChecked == true)
                CS.Controller.ActiveReportAddTable(table);
            else
                CS.Controller.ActiveReportRemoveTable(table);
        }

        private void OnSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (mFilling || !(mList.SelectedItem is ListBoxItem item) || Report == null)
                return;
            var table = (IReportTable)item.Tag;
            // Only an included table can become the selected one, so choosing an unticked row just
            // highlights it. Choosing the table that is already selected sends no command.
            if (Report.IncludedTables.Contains(table) && !ReferenceEquals(table, Report.SelectedTable))
                CS.Controller.SetActiveReportTable(table.Title);
        }

        private void Move(int step)
        {
            ITextReport report = Report;
            if (report == null || !(mList.SelectedItem is ListBoxItem item))
                return;
            // Works on a copy of the included order; e.g. [A, B, C] with B chosen and step -1
            // gives from 1, to 0 and [B, A, C]. An unticked row (from -1) or a move past either
            // end does nothing.
            var order = report.IncludedTables.ToList();
            int from = order.IndexOf((IReportTable)item.Tag);
            int to = from + step;
            if (from < 0 || to < 0 || to >= order.Count)
                return;
            var table = order[from];
            order.RemoveAt(from);
            order.Insert(to, table);
            CS.Controller.ActiveReportRearrangeTables(order);
        }
    }
}
