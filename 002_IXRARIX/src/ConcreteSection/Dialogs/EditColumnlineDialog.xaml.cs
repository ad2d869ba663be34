/*
 * Edits a ColumnLineXY through a UIGridline wrapper, which is shown in an inspector once the
 * window loads. OK closes the dialog only when the wrapper reports no validation message, and
 * callers read the edited result from Data.
 */
using System.Windows;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Management;
using IXRARIX.Data.UI;
using IXRARIX.ConcreteSection.Management.ViewModels.Model;
using IXRARIX.UI.Inspector;

namespace IXRARIX.ConcreteSection.Dialogs
{
    /// <summary>
    /// Interaction logic for EditColumnlineDialog.xaml
    /// </summary>
    public partial class EditColumnlineDialog
    {
        private readonly ColumnLineXY mGridline;
        private readonly UIGridline mUI;

        /// <summary>
        /// Creates a new one
        /// </summary>
        public EditColumnlineDialog(Window owner, ColumnLineXY gridline)
        {
            Debugging.AssertObject(gridline, "Null gridline");

            DataContext = this;
            Owner = owner;

            mGridline = gridline;
            // Edits go to this wrapper, which is built from the gridline passed in.
            mUI = new UIGridline(mGridline);

            InitializeComponent();
        }

        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            // Runs on Loaded, after InitializeComponent has created mInspector.
            mInspector.Inspector = new SingleInspector(mUI);
        }

        private void OnOK(object sender, RoutedEventArgs e)
        {
            // A null return means valid; any other string is the message shown to the user, and
            // the dialog stays open.
            string? invalid = mUI.IsValid();
            if (invalid == null)
            {
                DialogResult = true;
                Close();
            }
            else
            {
                MessageBox.Show(invalid, Controller<Data.Project, Data.Change>.ProductName, MessageBoxButton.OK, MessageBoxImage.Warning);
            }
        }

        private void OnCancel(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            Close();
        }

        /// <summary>
        /// Gets the gridline after being edited.
        /// </summary>
        public ColumnLineXY Data => mUI.ModifiedGridline;
    }
}
