using System.Windows.Controls;
using IXRARIX.UI.Inspector;

namespace IXRARIX.ConcreteSection.Controls
{
    /// <summary>
    /// A Project Manager tab: an inspector's rows in a pane that scrolls when they are taller than
    /// the tab.
    /// </summary>
    public class ScrollingInspector : UserControl
    {
        public ScrollingInspector()
        {
            Control = new InspectorControl();
            Content = new ScrollViewer
            {
                VerticalScrollBarVisibility = ScrollBarVisibility.Auto,
                HorizontalScrollBarVisibility = ScrollBarVisibility.Disabled,
                Content = Control,
            };
        }

        public InspectorControl Control { get; }

        public Inspector Inspector
        {
            get { return Control.Inspector; }
            set { Control.Inspector = value; }
        }
    }
}
