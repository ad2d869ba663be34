using System.Windows;

namespace IXRARIX.UI.Dialogs
{
    /// <summary>
    /// Asks how to move the model or the selected items; Data holds the answer.
    /// </summary>
    public class MoveObjectsDialog : InspectorDialog
    {
        public MoveObjectsDialog(Window owner)
            : this(owner, new MoveObjectsData())
        {
        }

        private MoveObjectsDialog(Window owner, MoveObjectsData data)
            : base("Move Model", owner, data)
        {
            Data = data;
        }

        public MoveObjectsData Data { get; }
    }
}
