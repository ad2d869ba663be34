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

        bool Annotations { get; set; }

        /// <summary>
        /// Shows the dialog in which the user sets up the plot.
        /// </summary>
        void DoCustomizeDialog();
    }
}
