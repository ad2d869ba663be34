using System.ComponentModel;

namespace IXRARIX.UI.Filters
{
    /// <summary>
    /// What a visual asks of the filter of its view: how to draw, and whether only selected
    /// objects are highlighted. A filter raises PropertyChanged when a setting changes; the layers
    /// listen to it.
    /// </summary>
    public interface IBaseFilter : INotifyPropertyChanged
    {
        GraphicQuality DrawingQuality { get; }

        bool HighLightViewMode { get; }
    }
}
