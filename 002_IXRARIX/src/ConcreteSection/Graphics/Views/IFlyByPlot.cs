namespace IXRARIX.ConcreteSection.Graphics.Views
{
    /// <summary>
    /// A plot that can label the point under the mouse.
    /// </summary>
    public interface IFlyByPlot
    {
        bool FlyByLabels { get; set; }
    }
}
