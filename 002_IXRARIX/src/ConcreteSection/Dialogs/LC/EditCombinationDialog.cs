using System.Windows;
using System.Windows.Controls;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.ConcreteSection.Management.ViewModels.Loads;
using IXRARIX.Data;
using IXRARIX.Data.Load;
using IXRARIX.UI.Dialogs;
using IXRARIX.UI.Inspector;

namespace IXRARIX.ConcreteSection.Dialogs.LC
{
    /// <summary>
    /// Edits a custom combination's name, design category, overstrength flag and whether it is
    /// analysed, in an inspector over a copy of it (the wrapper's setters write straight to what it
    /// wraps). OK hands the original and the copy to the controller.
    /// </summary>
    public class EditCombinationDialog : Window
    {
        private readonly FactoredCombination mCombination;
        private readonly FactoredCombination mCopy;

        public EditCombinationDialog(FactoredCombination combination, Window owner)
        {
            mCombination = combination;
            mCopy = new FactoredCombination(combination);
            Owner = owner;
            Title = "Custom Combination";
            Width = 360;
            SizeToContent = SizeToContent.Height;
            ResizeMode = ResizeMode.NoResize;
            WindowStartupLocation = owner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen;
            ShowInTaskbar = false;

            var panel = new StackPanel { Margin = new Thickness(12) };
            panel.Children.Add(new TextBlock { Text = combination.EffectiveEquation, Margin = new Thickness(0, 0, 0, 6) });
            panel.Children.Add(new InspectorControl { Inspector = new SingleInspector(new UIFactoredCombination(mCopy)) });
            panel.Children.Add(DialogButtons.OkCancel(OnOK));
            Content = panel;
        }

        private void OnOK()
        {
            var edit = new ModificationSet<FactoredCombination> { new ModificationPair<FactoredCombination>(mCombination, mCopy) };
            if (CS.Controller.ModifyCustomCombinations(edit))
                DialogResult = true;
        }
    }
}
