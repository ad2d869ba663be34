/*
 * Shows the copy dialog and reports the user's choices. CollectCopyInformation builds a
 * CopyInformation from the given objects and loads plus the project's areas, service cases and
 * named points. It shows that object in an inspector and returns it only when OK finds it valid.
 * The busy callback is switched off while the dialog waits and switched back on only when the user
 * accepts. UserSelect hands name lists to the multiple selection dialog.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.UI.Dialogs;
using IXRARIX.UI.Inspector;

namespace IXRARIX.ConcreteSection.Dialogs.GenerateCopies
{
    /// <summary>
    /// The copy dialog: the copy information (what to copy, the pattern, the cases or areas to
    /// copy to) in an inspector, accepted only when it is valid. Name lists open the multiple
    /// selection dialog.
    /// </summary>
    public class WPFGenerateCopiesControl : IGenerateCopiesControl
    {
        private readonly Window mOwner;
        private readonly Action<bool> mBroadcastBusy;

        public WPFGenerateCopiesControl(Window owner, Action<bool> broadcastBusy, ServiceCase activeLoadCase)
        {
            mOwner = owner;
            // A null callback becomes a no-op, so the busy calls below need no null checks.
            mBroadcastBusy = broadcastBusy ?? (x => { });
            ActiveLoadCase = activeLoadCase;
        }

        public ServiceCase ActiveLoadCase { get; }

        public CopyInformation CollectCopyInformation(IEnumerable<StructureObject> modelObjects, IEnumerable<Load> loads, bool loadsToOtherObjects)
        {
            var project = CS.Controller.Project;
            // The project is cast to Data.Project because only that type's ServiceCases is used
            // here; this control itself goes in as the first argument.
            var information = new CopyInformation(this, modelObjects, loads, project.Areas,
                ((Data.Project)project).ServiceCases, project.GetNamedPoints(), loadsToOtherObjects);

            var window = new Window
            {
                Owner = mOwner,
                Title = "Generate Copies",
                Width = 420,
                SizeToContent = SizeToContent.Height,
                WindowStartupLocation = mOwner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen,
                ShowInTaskbar = false,
            };
            var panel = new StackPanel { Margin = new Thickness(10) };
            panel.Children.Add(new InspectorControl { Inspector = new SingleInspector(information), NameWidth = 170 });
            panel.Children.Add(DialogButtons.OkCancel(() =>
            {
                // IsValid gives null for valid input, else the message to show. On an error the
                // window stays open, so the user can correct the input and press OK again.
                string error = information.IsValid();
                if (error != null)
                    MessageBox.Show(window, error, window.Title);
                else
                    window.DialogResult = true;
            }));
            window.Content = panel;

            // The program is ready while the dialog is up, and busy again for the copying.
            mBroadcastBusy(false);
            bool accepted = window.ShowDialog() == true;
            // Busy is set back only on OK; after a cancel the program stays ready and null is
            // returned.
            mBroadcastBusy(accepted);
            return accepted ? information : null;
        }

        public bool UserSelect(IReadOnlyList<Object> fullList, List<String> selectionList, String listName)
        {
            // selectionList is handed to the dialog as given; the result is true only when that
            // dialog closes with OK.
            return new MultipleSelectionListDialog(mOwner, fullList, selectionList, listName).ShowDialog() == true;
        }
    }
}
