using IXRARIX.UI.Graphics.Plotting;

namespace IXRARIX.ConcreteSection.Graphics.Views
{
    /// <summary>
    /// An interaction plot of the program: a plot that can also mark the factored demands.
    /// </summary>
    public interface ICSPlot : IPlotBase
    {
        bool PlotDemands { get; set; }
    }
}
