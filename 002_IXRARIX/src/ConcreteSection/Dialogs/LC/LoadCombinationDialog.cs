/*
 * Shows the service cases, one check box per building code and the factored combinations, in three
 * tabs. Every button either runs one CS.Controller command or opens a child dialog, then calls
 * Fill. Fill reads the manager again and rebuilds the lists and check boxes from scratch. The
 * lists hold snapshots, so Fill is the only way the window follows the manager's state.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Data.Loads.Manager;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.ConcreteSection.Management.ViewModels.Loads;
using IXRARIX.Data.Load;

namespace IXRARIX.ConcreteSection.Dialogs.LC
{
    /// <summary>
    /// The Load Case Manager: the project's service cases (add, edit, remove), the building codes
    /// whose combinations are generated (tick to enable), and the factored combinations that
    /// result (add and edit custom ones, delete them, turn generated ones into custom ones, open the
    /// code editor).
    /// Each action is one controller command; the lists are read again after it.
    /// </summary>
    public class LoadCombinationDialog : Window
    {
        /// <summary>
        /// Extended selection lets Remove send several cases in one command.
        /// </summary>
        private readonly ListBox mCases = new ListBox { SelectionMode = SelectionMode.Extended, MinHeight = 200 };
        private readonly StackPanel mCodes = new StackPanel { Margin = new Thickness(6) };
        /// <summary>
        /// Rows are UIFactoredCombination wrappers. Edit, Delete and Convert read IsAutoGenerated
        /// and WrappedCombination from them.
        /// </summary>
        private readonly DataGrid mCombinations = new DataGrid { AutoGenerateColumns = false, IsReadOnly = true, MinHeight = 200, CanUserAddRows = false };

        public LoadCombinationDialog()
        {
            Owner = Application.Current?.MainWindow;
            Title = "Load Case Manager";
            Width = 640;
            Height = 480;
            // Owner is null when the application has no main window, and the dialog then centres
            // on the screen.
            WindowStartupLocation = Owner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen;
            ShowInTaskbar = false;

            mCombinations.Columns.Add(new DataGridTextColumn { Header = "Name", Binding = new Binding(nameof(UIFactoredCombination.EquationName)) });
            mCombinations.Columns.Add(new DataGridTextColumn { Header = "Code", Binding = new Binding(nameof(UIFactoredCombination.CodeName)) });
            mCombinations.Columns.Add(new DataGridTextColumn { Header = "Combination", Binding = new Binding(nameof(UIFactoredCombination.EffectiveEquation)), Width = new DataGridLength(1, DataGridLengthUnitType.Star) });
            mCombinations.Columns.Add(new DataGridTextColumn { Header = "Type", Binding = new Binding(nameof(UIFactoredCombination.DesignCategoryName)) });
            mCombinations.Columns.Add(new DataGridTextColumn { Header = "Analyze", Binding = new Binding(nameof(UIFactoredCombination.IncludeInAnalysis)) });

            var tabs = new TabControl();
            tabs.Items.Add(new TabItem { Header = "Service Cases", Content = WithButtons(mCases, Button("Add", OnAddCase), Button("Edit", OnEditCase), Button("Remove", OnRemoveCases)) });
            tabs.Items.Add(new TabItem { Header = "Building Codes", Content = new ScrollViewer { Content = mCodes } });
            // The Code Editor button calls Fill afterwards, so the lists match whatever the
            // manager holds once the editor call returns.
            tabs.Items.Add(new TabItem { Header = "Combinations", Content = WithButtons(mCombinations, Button("Add", OnAddCombination), Button("Edit", OnEditCombination), Button("Delete", OnDeleteCombinations), Button("Convert to Custom", OnConvertCombinations), Button("Code Editor", (s, e) => { CS.Controller.ShowCombinationEditor(); Fill(); })) });

            // IsCancel makes Escape close the window, and IsDefault lets Enter press the same
            // button.
            var close = new Button { Content = "Close", Width = 80, IsCancel = true, IsDefault = true, HorizontalAlignment = HorizontalAlignment.Right, Margin = new Thickness(0, 8, 0, 0) };
            DockPanel.SetDock(close, Dock.Bottom);
            var dock = new DockPanel { Margin = new Thickness(10) };
            dock.Children.Add(close);
            // The close button is added first and docked to the bottom, so the tabs, as the last
            // child, fill the rest.
            dock.Children.Add(tabs);
            Content = dock;
            Fill();
        }

        /// <summary>
        /// The dialog reads what the read-only project view leaves out through the manager itself.
        /// </summary>
        private static LoadManager Loads => (LoadManager)CS.Controller.Project.LoadManager;

        private void Fill()
        {
            // ToList takes a snapshot, so the list box does not follow later changes until Fill
            // runs again.
            mCases.ItemsSource = Loads.ServiceCases.ToList();
            mCases.DisplayMemberPath = nameof(ServiceCase.NameWithStatus);
            // Wrappers are rebuilt on every Fill, so the grid's selection is lost after each
            // command.
            mCombinations.ItemsSource = Loads.FactoredCombinations.Select(c => new UIFactoredCombination(c)).ToList();

            mCodes.Children.Clear();
            foreach (string code in Loads.BuildingCodeNames)
            {
                var box = new CheckBox { Content = code, IsChecked = Loads.IsCodeEnabled(code), Margin = new Thickness(0, 2, 0, 2) };
                // Click is raised only by the user, not by setting IsChecked above, so building
                // the boxes sends no command.
                box.Click += (s, e) =>
                {
                    bool enable = box.IsChecked == true;
                    // Ticking "X" sends enable ["X"] and disable []. Unticking sends [] and ["X"].
                    CS.Controller.ModifyActiveBldgCodes(enable ? new[] { code } : new string[0], enable ? new string[0] : new[] { code });
                    // Refilling resets each box to what IsCodeEnabled reports, so a refused change
                    // shows its old state again.
                    Fill();
                };
                mCodes.Children.Add(box);
            }
        }

        private void OnAddCase(object sender, RoutedEventArgs e)
        {
            // The case is added with a generated name and Dead_Loads first, then edited.
            // Cancelling the dialog leaves it in the project with those values.
            var serviceCase = new ServiceCase(Loads.NextCaseName<ServiceCase>(), LoadSource.Dead_Loads, true);
            if (CS.Controller.AddServiceCase(serviceCase))
                new ServiceCaseDialog(serviceCase, this).ShowDialog();
            Fill();
        }

        private void OnEditCase(object sender, RoutedEventArgs e)
        {
            // Cases that are not user-defined are ignored without a message.
            if (mCases.SelectedItem is ServiceCase serviceCase && serviceCase.IsUserDefined)
            {
                new ServiceCaseDialog(serviceCase, this).ShowDialog();
                Fill();
            }
        }

        private void OnRemoveCases(object sender, RoutedEventArgs e)
        {
            var selected = mCases.SelectedItems.OfType<ServiceCase>().ToList();
            if (selected.Count > 0 && CS.Controller.RemoveServiceCases(selected))
                Fill();
        }

        private IEnumerable<UIFactoredCombination> SelectedCombinations => mCombinations.SelectedItems.OfType<UIFactoredCombination>();

        private void OnAddCombination(object sender, RoutedEventArgs e)
        {
            // AddCombinationDialog builds one factor box per case and sends nothing when there are
            // none, so Add does nothing without service cases.
            if (Loads.ServiceCases.Any())
            {
                new AddCombinationDialog(Loads.ServiceCases, Loads.NextCaseName<FactoredCombination>(), this).ShowDialog();
                Fill();
            }
        }

        private void OnEditCombination(object sender, RoutedEventArgs e)
        {
            // Generated combinations can't be edited here; Convert to Custom makes them editable.
            if (mCombinations.SelectedItem is UIFactoredCombination combination && !combination.IsAutoGenerated)
            {
                new EditCombinationDialog(combination.WrappedCombination, this).ShowDialog();
                Fill();
            }
        }

        private void OnDeleteCombinations(object sender, RoutedEventArgs e)
        {
            // With a mixed selection, Delete takes only the custom rows and Convert only the
            // generated ones. For example, 2 custom and 3 generated rows selected send 2 and 3
            // combinations respectively.
            var custom = SelectedCombinations.Where(c => !c.IsAutoGenerated).Select(c => c.WrappedCombination).ToList();
            if (custom.Count > 0 && CS.Controller.DeleteCustomCombinations(custom))
                Fill();
        }

        private void OnConvertCombinations(object sender, RoutedEventArgs e)
        {
            var generated = SelectedCombinations.Where(c => c.IsAutoGenerated).Select(c => c.WrappedCombination).ToList();
            if (generated.Count > 0 && CS.Controller.ConvertCasesToCustom(generated))
                Fill();
        }

        /// <summary>
        /// This method shares its name with the Button type; inside it, new Button still creates
        /// the control.
        /// </summary>
        private static Button Button(string text, RoutedEventHandler onClick)
        {
            var button = new Button { Content = text, Margin = new Thickness(0, 0, 6, 0), Padding = new Thickness(10, 2, 10, 2) };
            button.Click += onClick;
            return button;
        }

        /// <summary>
        /// The button row is added first and docked to the bottom, so the list added after it fills
        /// the remaining space.
        /// </summary>
        private static DockPanel WithButtons(FrameworkElement list, params Button[] buttons)
        {
            var row = new StackPanel { Orientation = Orientation.Horizontal, Margin = new Thickness(0, 6, 0, 0) };
            foreach (var button in buttons)
                row.Children.Add(button);
            DockPanel.SetDock(row, Dock.Bottom);
            var dock = new DockPanel { Margin = new Thickness(6) };
            dock.Children.Add(row);
            dock.Children.Add(list);
            return dock;
        }
    }
}
