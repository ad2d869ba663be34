using System;
using System.Linq;
using System.Windows;
using System.Windows.Input;

namespace IXRARIX.UI.Utilities
{
    /// <summary>
    /// A routed command that carries everything a ribbon button or menu item shows for it: its
    /// caption, the caption with the shortcut (the tool tip title), a longer description and a
    /// large and a small icon.
    /// </summary>
    public class FullCommand : RoutedUICommand
    {
        #region Constructors
        /// <param name="userText">The caption, without the shortcut.</param>
        /// <param name="cmdName">The command's name.</param>
        /// <param name="ownerType">The type that registers the command.</param>
        /// <param name="gestures">The keyboard shortcuts; empty when there is none.</param>
        /// <param name="toolTipTitle">The caption followed by the shortcut, for example "Save Project [Ctrl+S]".</param>
        /// <param name="toolTipDescription">What the command does, shown under the title.</param>
        /// <param name="largeImage">Pack URI of the 32 pixel icon.</param>
        /// <param name="smallImage">Pack URI of the 20 pixel icon.</param>
        public FullCommand(string userText, string cmdName, Type ownerType, InputGestureCollection gestures,
                           string toolTipTitle, string toolTipDescription, string largeImage, string smallImage)
            : base(userText, cmdName, ownerType, gestures)
        {
            ToolTipTitle = toolTipTitle;
            ToolTipDescription = toolTipDescription;
            LargeImageSource = largeImage;
            SmallImageSource = smallImage;
        }
        #endregion

        #region Properties
        public string ToolTipTitle { get; }

        public string ToolTipDescription { get; }

        /// <summary>
        /// Pack URI of the 32 pixel icon, as an image source binding takes it.
        /// </summary>
        public string LargeImageSource { get; }

        public string SmallImageSource { get; }
        #endregion

        #region Methods
        /// <summary>
        /// Runs the command on the target when the key event matches one of its shortcuts and the
        /// command can run there; the event is then marked handled. Used where a control sees a key
        /// before the window's command bindings would.
        /// </summary>
        public void HandleIf(IInputElement target, KeyEventArgs e)
        {
            if (e.Handled || !InputGestures.OfType<InputGesture>().Any(g => g.Matches(target, e)))
            {
                return;
            }

            if (CanExecute(null, target))
            {
                Execute(null, target);
                e.Handled = true;
            }
        }
        #endregion
    }
}
