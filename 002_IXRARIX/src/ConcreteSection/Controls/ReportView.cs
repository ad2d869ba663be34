/*
 * Renders the active report into a FlowDocument. GenerateReport walks the report's tables and
 * AddTable writes each one as a title, then a picture or a grid of generated cells, then its
 * footnote. mDirty lets OnChange put off the rebuild while the tab is hidden, and the visibility
 * handler catches it up. Mouse presses and menu items call Select first and then send controller
 * commands. Pictures come from the enclosing TabbedWindowFrame's views, found by walking up the
 * element tree, or from images that PasteClipboard keeps in mPasted.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Reporting;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.Data.Report;
using TableCell = System.Windows.Documents.TableCell;
using TableColumn = System.Windows.Documents.TableColumn;
using TableRow = System.Windows.Documents.TableRow;

namespace IXRARIX.ConcreteSection.Controls
{
    /// <summary>
    /// The Report tab: the project's active text report as a document, one titled table after
    /// another. A graphic table shows its picture, taken from the view that draws it. The document
    /// is rebuilt when the report or the project changes, at once if the tab is shown, else when
    /// it is next shown. A click inside a table selects it for the Report Settings tab; its column
    /// headers sort the table and carry the column's menu.
    /// </summary>
    public class ReportView : UserControl
    {
        /// <summary>
        /// Holds the document now shown; Print prints this same object and then replaces it.
        /// </summary>
        private readonly FlowDocumentScrollViewer mViewer;
        /// <summary>
        /// Images captured at paste time, keyed by the ClipboardGraphics object made for them, so a
        /// pasted table keeps its picture after the clipboard changes.
        /// </summary>
        private readonly Dictionary<IReportTable, BitmapSource> mPasted = new Dictionary<IReportTable, BitmapSource>();
        /// <summary>
        /// Starts true so the document is built the first time the tab becomes visible.
        /// </summary>
        private bool mDirty = true;

        public ReportView()
        {
            mViewer = new FlowDocumentScrollViewer { VerticalScrollBarVisibility = ScrollBarVisibility.Auto };
            Content = mViewer;
            IsVisibleChanged += (s, e) =>
            {
                // The event fires on both showing and hiding; only showing with changes pending
                // rebuilds.
                if (IsVisible && mDirty)
                    GenerateReport();
            };
        }

        public void OnChange(Change change)
        {
            // These messages are taken as leaving the report's content as it is, so they neither
            // rebuild nor mark the document stale.
            switch (change.Type)
            {
                case ChangeType.Selection:
                case ChangeType.Window:
                case ChangeType.None:
                    return;
            }
            // Any other change marks the document stale. It is rebuilt at once only while visible,
            // so a hidden tab does not regenerate on every edit.
            mDirty = true;
            if (IsVisible)
                GenerateReport();
        }

        /// <summary>
        /// Builds the document from the active report's tables, generating their rows first.
        /// </summary>
        public void GenerateReport()
        {
            mDirty = false;
            // With no open project or no active report, an empty document replaces the old one.
            ITextReport report = CS.Controller.IsProjectOpen ? CS.Controller.ActiveTextReport : null;
            var document = new FlowDocument { FontFamily = new FontFamily("Segoe UI"), FontSize = 11, PagePadding = new Thickness(40) };
            if (report != null)
            {
                document.Blocks.Add(new Paragraph(new Run(report.Name)) { FontSize = 18, FontWeight = FontWeights.Bold });
                // A TextReport supplies its generated tables. Any other report falls back to its
                // included tables, which AddTable draws only as far as rows already exist.
                var tables = (report as TextReport)?.GetGeneratedReportTables() ?? report.IncludedTables;
                foreach (IReportTable table in tables)
                    AddTable(document, report, table);
            }
            mViewer.Document = document;
        }

        private void AddTable(FlowDocument document, ITextReport report, IReportTable table)
        {
            var title = new Paragraph(new Run(table.Title)) { FontSize = 14, FontWeight = FontWeights.Bold, Margin = new Thickness(0, 12, 0, 4) };
            // Shading marks the table that the column commands will act on.
            if (ReferenceEquals(table, report.SelectedTable))
                title.Background = Brushes.LightSteelBlue;
            if (table.PageBreakBefore)
                title.BreakPageBefore = true;
            // A press on the title only selects the table.
            title.PreviewMouseLeftButtonDown += (s, e) => Select(table);
            document.Blocks.Add(title);

            // A graphic table whose picture is null gets only its title and footnote; a plain
            // table without generated rows gets no grid.
            if (table is GraphicTable graphic)
            {
                BitmapSource image = GraphicFor(graphic);
                if (image != null)
                    document.Blocks.Add(new BlockUIContainer(new Image { Source = image, Stretch = Stretch.Uniform, MaxWidth = 700 }));
            }
            else if (table.HaveGeneratedRows)
            {
                var columns = table.IncludedColumns;
                var grid = new Table { CellSpacing = 0, BorderBrush = Brushes.Gray, BorderThickness = new Thickness(0.5) };
                grid.PreviewMouseLeftButtonDown += (s, e) => Select(table);
                foreach (ITableColumn column in columns)
                    grid.Columns.Add(new TableColumn { Width = new GridLength(column.TableFractionWidth > 0 ? column.TableFractionWidth : 1.0, GridUnitType.Star) });
                var group = new TableRowGroup();
                if (table.ShowColumnHeaders)
                {
                    // Header and sub-header are joined by a line break into one bold cell.
                    TableRow header = Row(columns.Select(c => string.IsNullOrEmpty(c.SubHeader) ? c.Header : c.Header + "\n" + c.SubHeader), columns, true);
                    // Header cells are wired after the row is built. Each gets its column's index
                    // among the included columns, which the sort and menu commands use.
                    for (int c = 0; c < header.Cells.Count; c++)
                        HeaderCell(header.Cells[c], table, c);
                    group.Rows.Add(header);
                }
                for (int r = 0; r < table.GeneratedRowCount; r++)
                {
                    int row = r;
                    // A missing cell is written as empty text, so each row has one cell per
                    // included column.
                    group.Rows.Add(Row(Enumerable.Range(0, columns.Count).Select(c => table.GeneratedCell(row, c)?.Text ?? string.Empty), columns, false));
                }
                grid.RowGroups.Add(group);
                document.Blocks.Add(grid);
            }

            if (!string.IsNullOrEmpty(table.Footnote))
                document.Blocks.Add(new Paragraph(new Run(table.Footnote)) { FontStyle = FontStyles.Italic });
        }

        private static TableRow Row(IEnumerable<string> texts, IReadOnlyList<ITableColumn> columns, bool header)
        {
            var row = new TableRow();
            int i = 0;
            foreach (string text in texts)
            {
                var paragraph = new Paragraph(new Run(text)) { Margin = new Thickness(2, 1, 2, 1) };
                if (header)
                    paragraph.FontWeight = FontWeights.Bold;
                // The i-th text takes the i-th column's justification; Left, or any other value,
                // keeps the paragraph's default alignment.
                switch (columns[i++].Justification)
                {
                    case Justification.Right: paragraph.TextAlignment = TextAlignment.Right; break;
                    case Justification.Center: paragraph.TextAlignment = TextAlignment.Center; break;
                }
                row.Cells.Add(new TableCell(paragraph) { BorderBrush = Brushes.LightGray, BorderThickness = new Thickness(0.5) });
            }
            return row;
        }

        /// <summary>
        /// The column commands act on the selected table, so a table is selected before them.
        /// </summary>
        private static void Select(IReportTable table)
        {
            // The command is sent only when the table is not already selected, so repeated clicks
            // within one table send a single selection.
            if (!ReferenceEquals(CS.Controller.ActiveTextReport?.SelectedTable, table))
                CS.Controller.SetActiveReportTable(table.Title);
        }

        /// <summary>
        /// A click on a header sorts the table on its column (again flips the order). Its menu
        /// moves the column, makes it wider or narrower, aligns it, hides it or shows the table's
        /// columns again, and clears the report's filters.
        /// </summary>
        private static void HeaderCell(TableCell cell, IReportTable table, int index)
        {
            // The column list and index are captured when the document is built; the menu works on
            // these until the next rebuild wires new ones.
            IReadOnlyList<ITableColumn> columns = table.IncludedColumns;
            ITableColumn column = columns[index];
            cell.Cursor = Cursors.Hand;
            // The press is taken before the viewer starts a text selection, which takes the mouse.
            cell.PreviewMouseLeftButtonDown += (s, e) =>
            {
                e.Handled = true;
                Select(table);
                // The sort is asked for by table title and included-column index.
                CS.Controller.ActiveReportSortTableColumn(table.Title, index);
            };

            var menu = new ContextMenu();
            // Move Left is disabled at index 0 and Move Right at the last column, so a move always
            // has a neighbour.
            menu.Items.Add(ColumnItem("Move Left", index > 0, table, () => CS.Controller.ActiveReportMoveTableColumn(table.Title, index, index - 1)));
            menu.Items.Add(ColumnItem("Move Right", index < columns.Count - 1, table, () => CS.Controller.ActiveReportMoveTableColumn(table.Title, index, index + 1)));
            menu.Items.Add(new Separator());
            // Wider and Narrower send every column's share from Widths, not only the changed one.
            menu.Items.Add(ColumnItem("Wider", true, table, () => CS.Controller.ActiveReportChangeColumnWidths(table.Title, Widths(columns, index, 1.25))));
            menu.Items.Add(ColumnItem("Narrower", true, table, () => CS.Controller.ActiveReportChangeColumnWidths(table.Title, Widths(columns, index, 0.8))));
            menu.Items.Add(new Separator());
            menu.Items.Add(ColumnItem("Align Left", true, table, () => CS.Controller.ActiveReportSetColumnJustification(column, Justification.Left)));
            menu.Items.Add(ColumnItem("Align Center", true, table, () => CS.Controller.ActiveReportSetColumnJustification(column, Justification.Center)));
            menu.Items.Add(ColumnItem("Align Right", true, table, () => CS.Controller.ActiveReportSetColumnJustification(column, Justification.Right)));
            menu.Items.Add(new Separator());
            // Hiding sends the included columns without this one. It is disabled when only one
            // column is left, so a table keeps at least one.
            menu.Items.Add(ColumnItem("Hide Column", columns.Count > 1, table, () => CS.Controller.ActiveReportColumnsChanged(columns.Where(c => c != column).ToList())));
            // Enabled when fewer columns are included than are available, compared by count.
            menu.Items.Add(ColumnItem("Show All Columns", columns.Count < table.AvailableColumns.Count, table, () => CS.Controller.ActiveReportColumnsChanged(table.AvailableColumns)));
            menu.Items.Add(new Separator());
            menu.Items.Add(ColumnItem("Clear Report Filters", true, table, () => CS.Controller.ActiveReportClearFilters()));
            cell.ContextMenu = menu;
        }

        private static MenuItem ColumnItem(string header, bool enabled, IReportTable table, Action command)
        {
            var item = new MenuItem { Header = header, IsEnabled = enabled };
            item.Click += (s, e) =>
            {
                Select(table);
                command();
            };
            return item;
        }

        /// <summary>
        /// The included columns' shares of the table width, as drawn, with one column's share
        /// scaled and all of them brought back to a whole.
        /// </summary>
        private static double[] Widths(IReadOnlyList<ITableColumn> columns, int index, double scale)
        {
            // Worked example: shares 0.5, 0.25, 0.25 widened at index 1 by 1.25 become 0.5,
            // 0.3125, 0.25, total 1.0625, which normalise to about 0.471, 0.294, 0.235. Because
            // 0.8 is 1/1.25, Narrower after Wider brings back the same shares.
            double[] widths = columns.Select(c => c.TableFractionWidth > 0 ? c.TableFractionWidth : 1.0).ToArray();
            widths[index] *= scale;
            double total = widths.Sum();
            return widths.Select(w => w / total).ToArray();
        }

        /// <summary>
        /// The picture of a graphic table: a pasted clipboard image, or what the matching view
        /// draws now.
        /// </summary>
        private BitmapSource GraphicFor(GraphicTable table)
        {
            // A picture captured at paste time takes priority over whatever the clipboard holds
            // now.
            if (mPasted.TryGetValue(table, out BitmapSource pasted))
                return pasted;
            TabbedWindowFrame frame = Frame;
            switch (table)
            {
                case ClipboardGraphics _:
                    // A ClipboardGraphics table with no stored image shows the clipboard's current
                    // image, or nothing.
                    return Clipboard.ContainsImage() ? Clipboard.GetImage() : null;
                case RCSectionView _:
                    // The other graphic tables take a fresh picture from the frame's matching view
                    // on each rebuild. If no frame is found, they show nothing.
                    return frame?.FullModelImage();
                case MomentXInteraction _:
                    return frame?.MomentXGraphView.GetImage();
                case MomentYInteraction _:
                    return frame?.MomentYGraphView.GetImage();
                case BendingInteraction _:
                    return frame?.BendingGraphView.GetImage();
                case SurfaceInteraction _:
                    return frame?.SurfaceGraphView.GetImage();
                case MomentUnityDiagrams.Case unity:
                    // The unity and cracked-section cases carry the result whose picture is drawn.
                    return frame?.MomentResultsDiagramView.GetMomentUnityImage(unity.Result);
                case CrackedSectionGraphic.Case cracked:
                    return frame?.GetResultImage(cracked.Result);
                default:
                    return null;
            }
        }

        private TabbedWindowFrame Frame
        {
            get
            {
                DependencyObject node = this;
                while (node != null && !(node is TabbedWindowFrame))
                    node = LogicalTreeHelper.GetParent(node) ?? VisualTreeHelper.GetParent(node);
                return node as TabbedWindowFrame;
            }
        }

        /// <summary>
        /// Adds the clipboard's image to the report as a table, before the selected table.
        /// </summary>
        public void PasteClipboard()
        {
            if (!Clipboard.ContainsImage() || CS.Controller.ActiveTextReport == null)
                return;
            var table = new ClipboardGraphics();
            // The image is stored under the new table before the table is added, so a rebuild that
            // follows the add already finds it.
            mPasted[table] = Clipboard.GetImage();
            ITextReport report = CS.Controller.ActiveTextReport;
            // This is -1 when no table is selected, and also when the selected table is not among
            // the included ones; the value is passed on as the position to insert before.
            int before = report.SelectedTable == null ? -1 : report.IncludedTables.ToList().IndexOf(report.SelectedTable);
            CS.Controller.ActiveReportAddTable(table, before);
        }

        public void Print()
        {
            // Prints the built document, building it first if it is stale or missing.
            if (mDirty || mViewer.Document == null)
                GenerateReport();
            var dialog = new PrintDialog();
            if (dialog.ShowDialog() != true)
                return;
            FlowDocument document = mViewer.Document;
            document.PageWidth = dialog.PrintableAreaWidth;
            document.PageHeight = dialog.PrintableAreaHeight;
            // Making the column width equal to the page width keeps the text in a single column; a
            // FlowDocument otherwise splits a wide page into several.
            document.ColumnWidth = dialog.PrintableAreaWidth;
            dialog.PrintDocument(((IDocumentPaginatorSource)document).DocumentPaginator, CS.Controller.ActiveTextReport?.Name ?? "Report");
            // After printing, the document holds the printer's page sizes, so it is rebuilt for
            // the screen.
            GenerateReport();
        }
    }
}
