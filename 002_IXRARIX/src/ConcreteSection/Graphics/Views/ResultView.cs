using IXRARIX.ConcreteSection.Data;

namespace IXRARIX.ConcreteSection.Graphics.Views
{
    /// <summary>
    /// The Result View tab: the viewport showing the result layers of the result case chosen in
    /// the result filter. The viewport itself follows the changes; the view only drops what the
    /// mouse was doing when the project changes.
    /// </summary>
    public class ResultView : GraphicView
    {
        public override void OnChange(Change change)
        {
            if (change.Type == ChangeType.Project)
            {
                Escape();
            }
        }
    }
}
