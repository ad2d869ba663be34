using System.Windows;
using System.Windows.Controls;
using IXRARIX.Data;
using IXRARIX.UI.Inspector;

namespace IXRARIX.UI.Dialogs
{
    /// <summary>
    /// A dialog that edits one UIObject in an inspector, with OK and Cancel. OK closes it only when
    /// the object says its values can be used (IsValid); otherwise the object's message is shown.
    /// </summary>
    public class InspectorDialog : Window
    {
        private readonly UIObject mData;

        public InspectorDialog(string title, Window owner, UIObject data)
        {
            mData = data;
            Title = title;
            Owner = owner ?? Application.Current?.MainWindow;
            Width = 380;
            SizeToContent = SizeToContent.Height;
            ResizeMode = ResizeMode.NoResize;
            WindowStartupLocation = Owner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen;
            ShowInTaskbar = false;

            var inspector = new InspectorControl { NameWidth = 140, Inspector = new SingleInspector(data) };
            var panel = new StackPanel { Margin = new Thickness(10) };
            panel.Children.Add(inspector);
            panel.Children.Add(DialogButtons.OkCancel(OnOK));
            Content = panel;
        }

        private void OnOK()
        {
            var error = mData.IsValid();
            if (error != null)
            {
                MessageBox.Show(this, error, Title, MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }
            DialogResult = true;
        }
    }
}
