using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using IXRARIX.Core.Units;
using IXRARIX.Data.Materials;

namespace IXRARIX.UI.Dialogs.Materials
{
    /// <summary>
    /// Chooses a material of one kind from the material library, or defines a custom one. The
    /// current material is chosen at the start; a custom current material is listed first.
    /// </summary>
    public class MaterialDialog : Window
    {
        private readonly ListBox mList = new ListBox();

        private MaterialDialog(string title, Type kind, BaseMaterial current)
        {
            Title = title;
            Owner = Application.Current?.MainWindow;
            Width = 420;
            Height = 380;
            WindowStartupLocation = Owner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen;
            ShowInTaskbar = false;

            var library = MaterialDatabase.DB.Materials.Where(m => kind.IsInstanceOfType(m) && CustomMaterialDialog.IsProgramMaterial(m)).ToList();
            if (current != null && !library.Any(m => m.Path == current.Path))
            {
                library.Insert(0, current);
            }
            foreach (var material in library)
            {
                mList.Items.Add(Item(material));
            }
            mList.SelectedItem = mList.Items.Cast<ListBoxItem>().FirstOrDefault(i => ((BaseMaterial)i.Tag).Path == current?.Path);
            mList.MouseDoubleClick += (s, e) => OnOK();

            var custom = new Button { Content = "Custom...", Width = 80, HorizontalAlignment = HorizontalAlignment.Left, Margin = new Thickness(0, 8, 0, 0) };
            custom.Click += (s, e) => OnCustom(current);

            var buttons = DialogButtons.OkCancel(OnOK);
            var dock = new DockPanel { Margin = new Thickness(10) };
            DockPanel.SetDock(buttons, Dock.Bottom);
            DockPanel.SetDock(custom, Dock.Bottom);
            dock.Children.Add(buttons);
            dock.Children.Add(custom);
            dock.Children.Add(mList);
            Content = dock;
        }

        private BaseMaterial Selected => (mList.SelectedItem as ListBoxItem)?.Tag as BaseMaterial;

        /// <summary>
        /// The chosen concrete, or null when the dialog was cancelled.
        /// </summary>
        public static BaseMaterial ShowConcrete(Concrete current)
        {
            return Show(new MaterialDialog("Concrete Material", typeof(Concrete), current));
        }

        /// <summary>
        /// The chosen steel, or null when the dialog was cancelled.
        /// </summary>
        public static BaseMaterial ShowSteel(Steel current)
        {
            return Show(new MaterialDialog("Reinforcing Steel", typeof(Steel), current));
        }

        private static BaseMaterial Show(MaterialDialog dialog)
        {
            return dialog.ShowDialog() == true ? dialog.Selected : null;
        }

        /// <summary>
        /// "4 ksi Concrete: 4 ksi, E = 3,605 ksi"
        /// </summary>
        private static ListBoxItem Item(BaseMaterial material)
        {
            var text = string.Format("{0}: {1}, E = {2}", material.ShortName,
                                     Unit.ShowWithUnit(material.Strength, ETUnit.STRESS_UNIT), Unit.ShowWithUnit(material.E, ETUnit.STRESS_UNIT));
            return new ListBoxItem { Content = text, Tag = material };
        }

        private void OnCustom(BaseMaterial current)
        {
            var material = CustomMaterialDialog.ShowCustomMaterial(Selected ?? current);
            if (material != null)
            {
                var item = Item(material);
                mList.Items.Insert(0, item);
                mList.SelectedItem = item;
            }
        }

        private void OnOK()
        {
            if (Selected != null)
            {
                DialogResult = true;
            }
        }
    }
}
