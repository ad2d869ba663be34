using IXRARIX.ConcreteSection.Data;

namespace IXRARIX.ConcreteSection.Controls
{
    /// <summary>
    /// Tells the window that another tab of the view frame was chosen: the mode now shown and the
    /// one shown before.
    /// </summary>
    public class ViewTypeChange : Change
    {
        public readonly CSGraphicMode Mode;

        public readonly CSGraphicMode PreviousMode;

        public ViewTypeChange(CSGraphicMode mode, CSGraphicMode previousMode) : base(ChangeType.Window)
        {
            Mode = mode;
            PreviousMode = previousMode;
        }
    }
}
