/*
 * Builds a list of status entries for the current project's meshing, loads, analysis and moment
 * unity checks and shows them in a list control. Clicking an entry can switch the main window to
 * the results view or to a report of related tables. OnChange rebuilds the list by calling Mesh,
 * Load, Analysis and Design in that order, with separators between groups. It skips null entries
 * and stops after the first failure. Each stage reads Controller.Project and picks report tables
 * from TableFactory by title.
 */
#nullable enable

using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Report;
using IXRARIX.ConcreteSection.Data.Reporting.LoadTables;
using IXRARIX.ConcreteSection.Data.Reporting.ProjectTables;
using IXRARIX.ConcreteSection.Data.Reporting.ResultTables;

namespace IXRARIX.ConcreteSection.Controls
{
    /// <summary>
    /// Interaction logic for ProjectStatus.xaml
    /// </summary>
    public partial class ProjectStatus
    {
        /// <summary>
        /// Bound to mStatusList as its items source, so the Clear and Add calls in OnChange update
        /// the displayed list directly.
        /// </summary>
        private readonly ObservableCollection<StatusItem> mStatusItems;

        public ProjectStatus()
        {
            mStatusItems = new ObservableCollection<StatusItem>();
            InitializeComponent();
            DataContext = this;
            // This must follow InitializeComponent, because mStatusList only exists once the XAML
            // has been loaded.
            mStatusList.ItemsSource = mStatusItems;
        }

        /// <summary>
        /// The clicked entry is found by matching the clicked TextBlock's text against StatusText,
        /// so if two entries share the same text, the first one wins.
        /// </summary>
        private void mStatisList_MouseClick(object sender, MouseButtonEventArgs e)
        {
            var tb = e.OriginalSource as TextBlock;
            var statusItem = mStatusItems.FirstOrDefault(s => s.StatusText == tb?.Text);
            if (statusItem == null)
            {
                return;
            }
            // Control is "Results View" only when Analysis found results, and that entry then
            // carries no tables, so the click opens the results view.
            if (!statusItem.Tables.Any() && !string.IsNullOrWhiteSpace(statusItem.Control) && statusItem.Control == "Results View")
            {
                ((MainWindow)Application.Current.MainWindow).TabbedWindowFrame.SwitchToResultsView();
            }
            // This needs tables, and the branch above needs none, so a single click takes at most
            // one of the two switches.
            if (statusItem.Decorations.Equals(TextDecorations.Underline) && statusItem.Tables.Any())
            {
                ((MainWindow)Application.Current.MainWindow).TabbedWindowFrame.SwitchToReport(statusItem.Tables);
            }
        }

        internal void OnChange()
        {
            mStatusItems.Clear();
            // Design can return null when there are no unity checks; the loop below drops that
            // entry.
            var statusItems = new List<StatusItem?>
            {
                GenericItem.Seperator,
                Mesh(),
                Load(),
                AnalysisItem.Seperator,
                Analysis(),
                Design()
            };
            foreach (var statusItem in statusItems)
            {
                if (statusItem == null)
                {
                    continue;
                }
                mStatusItems.Add(statusItem);
                // The failing entry is still shown, but every later entry is dropped. For example,
                // a meshing failure hides Load, the analysis separator, Analysis and Design.
                if (statusItem.StatusType == StatusType.Failure)
                {
                    break;
                }
            }
        }

        private StatusItem Mesh()
        {
            var meshInfo = Controller.Project.MeshingInfo;
            // Error details go through WordWrap(30), or are null when there are none, and the
            // warnings table is attached for the click-through report.
            if (meshInfo?.HasError == true)
            {
                var error = meshInfo.Error;
                return new GenericItem(StatusType.Failure, error.Heading, null,
                    error.Details.Any() ? error.Details.WordWrap(30) : null,
                    GetTables(t => t.Title == WarningsTable.TitleString));
            }

            // Warnings are checked before the missing-mesh case, so a meshing warning reports
            // "Meshing Done" without looking at Model.Mesh.
            if (Controller.Project.MeshingInfo?.HasWarning ?? false)
            {
                return new GenericItem(StatusType.Warning, "Meshing Done", null,
                    Controller.Project.MeshingInfo.CombinedWarning(), null);
            }
            if (Controller.Project.Model.Mesh == null)
            {
                // A Failure here ends the list in OnChange.
                return new GenericItem(StatusType.Failure, "No Mesh", null, "No meshing information exists.", null);
            }
            return new GenericItem(StatusType.Okay, "Meshing Done", null,
                $"Meshing was successful, meshed plate count = {Controller.Project.Model.Mesh.Mesh.ElementCount}.",
                null);
        }

        private StatusItem Load()
        {
            // Only non-zero loads decide hasLoad, but the messages count all loads. With three
            // loads, one of them non-zero, and no factored combinations, the warning says 3
            // load(s).
            var hasLoad = Controller.Project.Loads.Any(l => !l.IsZero);
            var hasCombination =
                Controller.Project.LoadManager.FactoredCombinations.Any();
            if (hasLoad && !hasCombination)
            {
                return new LoadStatusItem(StatusType.Warning, "Load Status", null,
                    $"The project contains {Controller.Project.Loads.Count()} load(s), but no Factored Combinations. \nFactored Combinations can be created using the Load Case Manager.",
                    null);
            }
            if (hasLoad)
            {
                return new LoadStatusItem(StatusType.Okay, "Load Status", null,
                    $"The project contains {Controller.Project.Loads.Count()} load(s).\nClick for more information.",
                    GetTables(t => t.Title == PointLoadTable.TitleString || t.Title == ServiceCaseTable.TitleString || t.Title == FactoredCombinationTable.TitleString));
            }
            return new LoadStatusItem(StatusType.Warning, "No Loads", null,
                "The project does not contain any applied loads.\nAdd loads to see concrete and rebar specific results.",
                null);
        }

        private StatusItem Analysis()
        {
            var analysisInfo = Controller.Project.AnalysisInfo;
            if (analysisInfo == null)
            {
                // A missing AnalysisInfo gives a Warning, not a Failure, so OnChange still goes on
                // to Design.
                return new AnalysisItem(StatusType.Warning, "Working on Results", null, "Analysis results are not available yet.",
                    null);
            }
            if (analysisInfo.HasError)
            {
                return new AnalysisItem(StatusType.Failure, "Analysis Failed", null,
                    new[] { analysisInfo.Error.Print() }.WordWrap(50),
                    GetTables(t => t.Title == AnalysisLogTable.TitleString));
            }
            var hasResults = Controller.Project.Results.Any();
            // The click handler reads this value to decide whether to open the results view.
            var control = hasResults ? "Results View" : null;

            if (analysisInfo.HasWarning)
            {
                return new AnalysisItem(StatusType.Warning, "Analysis Done", control,
                    $"{analysisInfo.CombinedWarning()}\nClick for more information.", string.IsNullOrEmpty(control) ? GetTables(t => t.Title == AnalysisLogTable.TitleString) : null);
            }
            var message = "The Analysis was successful.";
            if (hasResults)
            {
                message += "\nClick for more information.";
            }
            return new AnalysisItem(StatusType.Okay, "Analysis Done", control, message, null);
        }

        private StatusItem? Design()
        {
            if (!Controller.Project.UnityChecks.Any())
            {
                // Returning null leaves out the design entry instead of showing an empty one.
                return null;
            }
            // The test is strictly greater than 1.0, so a value of exactly 1.0 falls through to
            // the OK entry.
            if (Controller.Project.UnityChecks.Any(r => r.MomentUnity > 1.0))
            {
                return new AnalysisItem(StatusType.Failure, "Moment Unity > 1.0", null,
                    "The moment unity value has exceeded 1.0 for at least one Result Case.\nClick for more information.",
                    GetTables(t => t.Title == UnityCheckTable.TitleString));
            }
            return new AnalysisItem(StatusType.Okay, "Moment Unity OK", null,
                "The moment unity value is less than 1.0 for all Result Cases.\nClick for more information.",
                GetTables(t => t.Title == UnityCheckTable.TitleString));
        }

        private static IReadOnlyList<IReportTable> GetTables(System.Func<IReportTable, bool> predicFunc)
        {
            // ToList takes a snapshot of the matching tables at the moment the status is built.
            return TableFactory.Instance.Tables.Where(predicFunc).ToList();
        }
    }
}
