/*
 * Wraps a 3D graph control for derived surface plots. The constructor makes the control, shows it
 * as the content and records the plot in a static list of weak references. A derived plot calls
 * CreatePlot, which resets the control, sets titles and fonts, copies the flat X, Y and Z arrays
 * into a grid of subsets by points, replaces the labelled points and then applies the stored
 * display settings. Each display property stores its value and reapplies all of them, and
 * ClearSettingsFiles puts those settings back to their defaults on every plot still alive.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Gigasoft.ProEssentials;
using Gigasoft.ProEssentials.Enums;
using IXRARIX.Data.Preferences;

namespace IXRARIX.UI.Graphics.Plotting
{
    /// <summary>
    /// The base of a 3D surface plot: a 3D graph control filled by CreatePlot with a grid of
    /// points (xPoints rows of yPoints each, laid out row by row) and labelled points over it.
    /// </summary>
    public abstract class Plot3DBase : UserControl, IPlotBase
    {
        #region Private Data

        /// <summary>
        /// Made in the constructor and never replaced, so derived plots can draw, print and copy it
        /// at any time.
        /// </summary>
        protected Pe3doWpf Pe3do1;

        /// <summary>
        /// These defaults are the ones ClearSettingsFiles restores; Annotations is not among them.
        /// </summary>
        private bool mDataPoints = true;
        private GridStyle mGridLines = GridStyle.Thin;
        private DataShadows mShadows = DataShadows.None;
        private bool mAnnotations = true;

        #endregion

        #region Constructors

        protected Plot3DBase()
        {
            Pe3do1 = new Pe3doWpf();
            Content = Pe3do1;
            // A weak reference lets a closed plot be collected; ClearSettingsFiles drops the dead
            // entries.
            sPlots.Add(new WeakReference<Plot3DBase>(this));
        }

        #endregion

        #region Accessors

        public bool DataPoints
        {
            get => mDataPoints;
            set
            {
                mDataPoints = value;
                // Every setter reapplies all three settings, so the order in which they are set
                // does not matter.
                ApplyDisplaySettings();
            }
        }

        public GridStyle GridLines
        {
            get => mGridLines;
            set
            {
                mGridLines = value;
                ApplyDisplaySettings();
            }
        }

        public DataShadows Shadows
        {
            get => mShadows;
            set
            {
                mShadows = value;
                ApplyDisplaySettings();
            }
        }

        /// <summary>
        /// Whether the labels of the labelled points are shown.
        /// </summary>
        public bool Annotations
        {
            get => mAnnotations;
            set
            {
                mAnnotations = value;
                // This setting bypasses ApplyDisplaySettings and survives ClearSettingsFiles.
                Pe3do1.PeAnnotation.InFront = value;
                Pe3do1.Invalidate();
            }
        }

        #endregion

        #region Abstract Methods

        public abstract void PrintPreview(bool justPrint = false);

        public abstract BitmapSource GetImage();

        #endregion

        #region Public Methods

        public void PrintPreview(Action<UserControl, bool> switchToPrintPreview, bool justPrint)
        {
            // With a null callback nothing happens.
            switchToPrintPreview?.Invoke(this, justPrint);
        }

        public void CopyToClipboard()
        {
            BitmapSource image = GetImage();
            // When GetImage gives null, the clipboard is left as it was.
            if (image != null)
            {
                Clipboard.SetImage(image);
            }
        }

        /// <summary>
        /// Lets the user set up the chart in the control's own dialog.
        /// </summary>
        public void DoCustomizeDialog()
        {
            Pe3do1.PeFunction.ShowCustomizeDialog();
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Fills the control: label1 and label2 are the title and subtitle, label3 to label5 the
        /// X, Y and Z axis labels; the data points (x, y, z, label) are drawn in the colour.
        /// </summary>
        protected void CreatePlot(string label1, string label2, string label3, string label4, string label5,
                                  int yPoints, int xPoints, double[] xData, double[] yData, double[] zData,
                                  Tuple<double, double, double, string>[] data, Color color,
                                  FontPreference titleFont, FontPreference plotDataFont)
        {
            // Resetting first stops titles, fonts and data of the previous plot carrying over; the
            // stored display choices are put back by ApplyDisplaySettings at the end.
            Pe3do1.PeFunction.Reset();
            Pe3do1.PeString.MainTitle = label1;
            Pe3do1.PeString.SubTitle = label2;
            Pe3do1.PeString.XAxisLabel = label3;
            Pe3do1.PeString.YAxisLabel = label4;
            Pe3do1.PeString.ZAxisLabel = label5;
            // Null font preferences leave the control's fonts as the reset left them.
            if (titleFont != null)
            {
                Pe3do1.PeFont.MainTitle.Font = titleFont.FontValue.Name;
                Pe3do1.PeFont.MainTitle.Bold = titleFont.FontValue.Bold;
                Pe3do1.PeFont.MainTitle.Italic = titleFont.FontValue.Italic;
            }
            if (plotDataFont != null)
            {
                Pe3do1.PeFont.Label.Font = plotDataFont.FontValue.Name;
                Pe3do1.PeFont.Label.Bold = plotDataFont.FontValue.Bold;
                Pe3do1.PeFont.Label.Italic = plotDataFont.FontValue.Italic;
            }

            // Each of the xPoints subsets is one row holding yPoints values.
            Pe3do1.PeData.Subsets = xPoints;
            Pe3do1.PeData.Points = yPoints;
            for (int s = 0; s < xPoints; s++)
            {
                for (int p = 0; p < yPoints; p++)
                {
                    // For example, with yPoints 4, row 2 and point 1 read flat index 2 * 4 + 1 =
                    // 9.
                    int i = s * yPoints + p;
                    // This ends only the current row, but every later row starts at a larger index
                    // and stops at once. Cells past the end of the shortest array keep whatever
                    // the reset left there.
                    if (i >= xData.Length || i >= yData.Length || i >= zData.Length) break;
                    Pe3do1.PeData.X[s, p] = (float)xData[i];
                    Pe3do1.PeData.Y[s, p] = (float)yData[i];
                    Pe3do1.PeData.Z[s, p] = (float)zData[i];
                }
            }

            // Clearing first stops labelled points of an earlier, longer list from staying after
            // the new ones.
            Pe3do1.PeAnnotation.Graph.X.Clear();
            Pe3do1.PeAnnotation.Graph.Y.Clear();
            Pe3do1.PeAnnotation.Graph.Z.Clear();
            Pe3do1.PeAnnotation.Graph.Text.Clear();
            Pe3do1.PeAnnotation.Graph.Color.Clear();
            // Null data gives no labelled points; all of them share the one colour.
            for (int i = 0; i < (data?.Length ?? 0); i++)
            {
                Pe3do1.PeAnnotation.Graph.X[i] = data[i].Item1;
                Pe3do1.PeAnnotation.Graph.Y[i] = data[i].Item2;
                Pe3do1.PeAnnotation.Graph.Z[i] = data[i].Item3;
                Pe3do1.PeAnnotation.Graph.Text[i] = data[i].Item4;
                Pe3do1.PeAnnotation.Graph.Color[i] = color;
            }
            ApplyDisplaySettings();
            // Called after all data and settings are in, so the image is rebuilt from the complete
            // plot.
            Pe3do1.PeFunction.ReinitializeResetImage();
        }

        #endregion

        #region Static Methods

        private static readonly System.Collections.Generic.List<WeakReference<Plot3DBase>> sPlots = new System.Collections.Generic.List<WeakReference<Plot3DBase>>();

        /// <summary>
        /// Drops the display choices made on the open plots, which go back to the defaults and are
        /// drawn again.
        /// </summary>
        public static void ClearSettingsFiles()
        {
            // Entries whose plot has been collected are removed before the loop runs.
            sPlots.RemoveAll(r => !r.TryGetTarget(out _));
            foreach (var reference in sPlots)
            {
                reference.TryGetTarget(out Plot3DBase plot);
                // Only the fields are set here, so the setters do not redraw three times; the
                // single ApplyDisplaySettings call below draws once.
                plot.mDataPoints = true;
                plot.mGridLines = GridStyle.Thin;
                plot.mShadows = DataShadows.None;
                plot.ApplyDisplaySettings();
            }
        }

        #endregion

        #region Private Methods

        private void ApplyDisplaySettings()
        {
            // DataPoints picks between a line with marked points and a plain line.
            Pe3do1.PePlot.Method = mDataPoints ? SGraphPlottingMethod.PointsPlusLine : SGraphPlottingMethod.Line;
            Pe3do1.PeGrid.Style = mGridLines;
            Pe3do1.PePlot.DataShadows = mShadows;
            Pe3do1.Invalidate();
        }

        #endregion
    }
}
