using Gigasoft.ProEssentials.Enums;

namespace IXRARIX.UI.Graphics.Plotting
{
    /// <summary>
    /// The display settings every plot offers its filter.
    /// </summary>
    public interface IPlotBase
    {
        bool DataPoints { get; set; }

        GridStyle GridLines { get; set; }

        DataShadows Shadows { get; set; }
    }
}
