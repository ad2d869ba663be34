using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Shapes;
using IXRARIX.Core.Units;

namespace IXRARIX.UI.Controls
{
    /// <summary>
    /// The legend of a result contour: a bar coloured from the smallest to the largest result,
    /// with the result's name over it and values along it. Setting the data or the bands builds
    /// the bar's brush and raises LinearGradientBrushChanged with it, so the result visuals are
    /// coloured alike. This bar lies horizontally, values below it.
    /// </summary>
    public class ColorContourBar : UserControl
    {
        #region Private Data

        private readonly TextBlock mTitle = new TextBlock { HorizontalAlignment = HorizontalAlignment.Center };
        private readonly Rectangle mBar = new Rectangle { Stroke = Brushes.Black, StrokeThickness = 0.5 };
        private readonly Grid mLabels = new Grid();
        private Color[] mColors = { Colors.Blue, Colors.Green, Colors.Yellow, Colors.Red };
        private double? mMinTension;
        private int mBandSteps;
        private string mName = "";
        private ETUnit mUnit = ETUnit.UNITLESS_UNIT;

        #endregion

        #region Constructors

        public ColorContourBar()
        {
            var panel = new DockPanel { LastChildFill = true };
            DockPanel.SetDock(mTitle, Dock.Top);
            DockPanel.SetDock(mLabels, IsVertical ? Dock.Right : Dock.Bottom);
            panel.Children.Add(mTitle);
            panel.Children.Add(mLabels);
            if (IsVertical) mBar.Width = 24; else mBar.Height = 24;
            panel.Children.Add(mBar);
            Content = panel;
            Range = new ContourRange(0, 0, 0, null);
        }

        #endregion

        #region Accessors

        public event LinearGradientBrushChangedEventHandler LinearGradientBrushChanged;

        public ContourRange Range { get; private set; }

        public double RangeStart => Range.RangeStart;

        public double RangeEnd => Range.RangeEnd;

        /// <summary>
        /// The bar's brush, the smallest result at its start.
        /// </summary>
        public LinearGradientBrush GradientBrush { get; private set; }

        protected virtual bool IsVertical => false;

        #endregion

        #region Public Methods

        /// <summary>
        /// The number of flat colour bands, or zero for a smooth gradient.
        /// </summary>
        public void SetColorBandSteps(int steps)
        {
            mBandSteps = steps;
            Range = new ContourRange(Range.RangeStart, Range.RangeEnd, mBandSteps, mMinTension);
            Rebuild();
        }

        /// <summary>
        /// Shows the results from min to max, named and in units, in the four colours from the
        /// smallest to the largest; minTension keeps that share of the bar for values above zero.
        /// </summary>
        public void SetData(double min, double max, string name, ETUnit unit, Color c1, Color c2, Color c3, Color c4, double? minTension = null)
        {
            mName = name ?? "";
            mUnit = unit;
            mColors = new[] { c1, c2, c3, c4 };
            mMinTension = minTension;
            Range = new ContourRange(min, max, mBandSteps, mMinTension);
            Visibility = Visibility.Visible;
            Rebuild();
        }

        #endregion

        #region Protected Methods

        protected virtual void OnGradientBrushChanged(LinearGradientBrush brush)
        {
            LinearGradientBrushChanged?.Invoke(this, new LinearGradientBrushChangedEventArgs(brush));
        }

        #endregion

        #region Private Methods

        private void Rebuild()
        {
            GradientBrush = BuildBrush();
            mBar.Fill = IsVertical ? Flip(GradientBrush) : GradientBrush;
            mTitle.Text = mName + " (" + Unit.showUnit(mUnit) + ")";
            BuildLabels();
            OnGradientBrushChanged(GradientBrush);
        }

        /// <summary>
        /// Along X from 0 to 1: the four colours, or flat bands each in the colour of its middle.
        /// </summary>
        private LinearGradientBrush BuildBrush()
        {
            var brush = new LinearGradientBrush { StartPoint = new Point(0, 0), EndPoint = new Point(1, 0) };
            if (Range.BandSteps <= 0)
            {
                for (int i = 0; i < 4; i++)
                {
                    brush.GradientStops.Add(new GradientStop(mColors[i], Range.StopOffsets[i]));
                }
                return brush;
            }
            for (int band = 0; band < Range.BandSteps; band++)
            {
                double from = (double)band / Range.BandSteps;
                double to = (double)(band + 1) / Range.BandSteps;
                Color color = ColorAt(Range.ColorOffset(from));
                brush.GradientStops.Add(new GradientStop(color, from));
                brush.GradientStops.Add(new GradientStop(color, to));
            }
            return brush;
        }

        private Color ColorAt(double offset)
        {
            var stops = Range.StopOffsets;
            for (int i = 0; i < 3; i++)
            {
                if (offset <= stops[i + 1] || i == 2)
                {
                    double span = stops[i + 1] - stops[i];
                    double t = span > 0 ? Math.Max(0, Math.Min(1, (offset - stops[i]) / span)) : 1;
                    Color a = mColors[i], b = mColors[i + 1];
                    return Color.FromArgb((byte)(a.A + (b.A - a.A) * t), (byte)(a.R + (b.R - a.R) * t),
                                          (byte)(a.G + (b.G - a.G) * t), (byte)(a.B + (b.B - a.B) * t));
                }
            }
            return mColors[3];
        }

        /// <summary>
        /// A vertical bar has its smallest value at the bottom.
        /// </summary>
        private static LinearGradientBrush Flip(LinearGradientBrush brush)
        {
            var flipped = brush.Clone();
            flipped.StartPoint = new Point(0, 1);
            flipped.EndPoint = new Point(0, 0);
            return flipped;
        }

        private void BuildLabels()
        {
            mLabels.Children.Clear();
            mLabels.RowDefinitions.Clear();
            mLabels.ColumnDefinitions.Clear();
            var edges = Range.BandEdges.ToList();
            if (IsVertical) edges.Reverse();
            for (int i = 0; i < edges.Count; i++)
            {
                var label = new TextBlock
                {
                    Text = Unit.show(mUnit, edges[i], ETUnitFormat.NICE_UNIT, -1, ETShowUnit.NO_UNIT),
                    HorizontalAlignment = IsVertical ? HorizontalAlignment.Left
                        : i == 0 ? HorizontalAlignment.Left : i == edges.Count - 1 ? HorizontalAlignment.Right : HorizontalAlignment.Center,
                    VerticalAlignment = !IsVertical ? VerticalAlignment.Top
                        : i == 0 ? VerticalAlignment.Top : i == edges.Count - 1 ? VerticalAlignment.Bottom : VerticalAlignment.Center
                };
                if (IsVertical)
                {
                    mLabels.RowDefinitions.Add(new RowDefinition());
                    Grid.SetRow(label, i);
                }
                else
                {
                    mLabels.ColumnDefinitions.Add(new ColumnDefinition());
                    Grid.SetColumn(label, i);
                }
                mLabels.Children.Add(label);
            }
        }

        #endregion
    }
}
