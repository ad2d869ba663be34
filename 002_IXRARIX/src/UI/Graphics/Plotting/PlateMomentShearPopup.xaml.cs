/*
 * A window that shows plots, each drawing a single data series against evenly spaced x positions.
 * The user can hide or show each plot with a checkbox, copy a snapshot of the window to the
 * clipboard, or hand that snapshot to a print delegate. InitializePlot sets up a ProEssentials
 * chart from a data array. It reads the null marker, x start, x range, fonts and desk color from
 * fields, so those must hold values before it runs. When the window loads, the header text blocks
 * are cut short with a trailing "..." so each fits its share of the window width.
 */
namespace IXRARIX.UI.Graphics.Plotting
{
	using IXRARIX.Data.Preferences;
	using IXRARIX.UI.Utilities;
	using System;
	using System.Windows;
	using System.Windows.Media;
	using System.Windows.Media.Imaging;
	using System.Windows.Controls;

	using Gigasoft.ProEssentials.Enums;
	using Gigasoft.ProEssentials;

    /// <summary>
    /// Interaction logic for PlateMomentShearPopup.xaml
    /// </summary>
    public partial class PlateMomentShearPopup : Window
    {
        private Double mNullDataValue;
        private Double mXRange;
        private Double mXStart;
        private Color mDeskColor;
        private Action<RenderTargetBitmap> mPrintAction;
        private FontPreference mTextFont;
        private FontPreference mTitleFont;
        private FontPreference mLabelFont;

        /// <summary>
        /// Snapshot of the window as it is drawn. The buttons are Hidden rather than Collapsed, so
        /// they keep their layout space and the rest of the window does not move. The bitmap is the
        /// window width less the grid's left and right margins (800 with margins of 10 gives 780),
        /// by the grid height less its top margin. Render draws from the window's origin, so the
        /// area past that size is cut off. At 96 dpi one pixel equals one device-independent unit.
        /// </summary>
        public RenderTargetBitmap PlotAreaBitmap
        {
            get
            {
                Double height;
                Int32 width;

                mCopyButton.Visibility = System.Windows.Visibility.Hidden;
                mPrintButton.Visibility = System.Windows.Visibility.Hidden;
                mCloseButton.Visibility = System.Windows.Visibility.Hidden;

                width = (Int32)((this.ActualWidth - mGrid.Margin.Right) - mGrid.Margin.Left);
                height = (Int32)((mGrid.ActualHeight - mGrid.Margin.Top));
                RenderTargetBitmap TargetBitmap = new RenderTargetBitmap(width, (int)height, 96d, 96d, PixelFormats.Pbgra32);
                TargetBitmap.Render(this);

                mCopyButton.Visibility = System.Windows.Visibility.Visible;
                mPrintButton.Visibility = System.Windows.Visibility.Visible;
                mCloseButton.Visibility = System.Windows.Visibility.Visible;

                return TargetBitmap;
            }
        }

		/// <summary>
		/// Creates a new PlateMomentShearPopup window
		/// </summary>
		public PlateMomentShearPopup()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Measures the width a TextBlock needs to show its text in its current font
        /// </summary>
        /// <param name="Block"></param>
        /// <returns></returns>
        double ComputeDesiredTextBlockWidth(TextBlock Block)
        {
            // Only the block's text and font properties affect the result; the brush has no effect
            // on the measured width, which is in device-independent units.
            FormattedText TextProperties = new FormattedText(Block.Text, System.Globalization.CultureInfo.CurrentUICulture, FlowDirection.LeftToRight, new Typeface(Block.FontFamily, Block.FontStyle, Block.FontWeight, Block.FontStretch), Block.FontSize, Brushes.Black, 1.0);
            return TextProperties.Width;
        }

        /// <summary>
        /// Creates formatted text in the given font and size
        /// </summary>
        /// <param name="Text"></param>
        /// <param name="FontName"></param>
        /// <param name="FontSize"></param>
        /// <returns></returns>
        FormattedText CreateFormattedText(String Text, String FontName, Double FontSize)
        {
            // The culture is fixed to en-us, and the typeface is built from the family name alone,
            // so it uses the default style, weight and stretch.
            return new FormattedText(Text, System.Globalization.CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, new Typeface(FontName), FontSize, Brushes.Black, 1.0);
        }

        private void mCopyButton_Click(object sender, RoutedEventArgs e)
        {
            // Any exception from clearing or setting the clipboard is caught and dropped, so a
            // failed copy gives no message.
            try
            {
                Clipboard.Clear();
                Clipboard.SetImage(PlotAreaBitmap);
            }
            catch
            {
            }
        }

        private void mPrintButton_Click(object sender, RoutedEventArgs e)
        {
            // A fresh snapshot is taken on each click; what printing does is up to mPrintAction,
            // which must be assigned before this runs.
            mPrintAction.Invoke(PlotAreaBitmap);
        }

        private void mCloseButton_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }

        private void InitializePlot(PesgoWpf Plot, Double[] Data, String XAxisLabel, String YAxisLabel, String Title)
        {
            // Reinitialize here returns the chart to its defaults, so settings from any earlier
            // call do not carry over.
            Plot.PeFunction.Reinitialize();
            Plot.PeConfigure.PrepareImages = true;
            Plot.PePlot.Option.BarGlassEffect = true;
            Plot.PePlot.Option.AreaBevelStyle = BevelStyle.MediumSmooth;
            Plot.PePlot.Option.SplineBevelStyle = SplineBevelStyle.MediumSmooth;
            Plot.PePlot.Option.PointGradientStyle = PlotGradientStyle.RadialBottomRight;
            Plot.PeColor.PointBorderColor = Color.FromArgb(100, 0, 0, 0);
            Plot.PePlot.Option.LineSymbolThickness = 3;
            Plot.PePlot.Option.AreaBorder = 1;
            Plot.PeUserInterface.Dialog.AllowSvgExport = true;
            Plot.PeConfigure.PrepareImages = true;

            // Data
            Plot.PeData.Subsets = 1;
            Plot.PeData.Points = Data.Length;
            // Y values equal to mNullDataValue count as missing, and with NullDataGaps on the line
            // is broken at those points instead of joined across them.
            Plot.PeData.NullDataValue = mNullDataValue;
            Plot.PeData.NullDataValueX = mNullDataValue;
            Plot.PePlot.Option.NullDataGaps = true;
            Plot.PePlot.Option.LineGapThreshold = 0d;
            for (Int32 Point = 0; Point < Data.Length; Point++)
            {
                // Spreads the points evenly from mXStart to mXStart + mXRange: the first point
                // lands on the start and the last on the end. For 5 points with start 0 and range
                // 2, x is 0, 0.5, 1, 1.5, 2. Both x and y are stored as float, so double precision
                // is reduced.
                Plot.PeData.X[0, Point] = (float)(mXStart + mXRange * ((Double)Point / (Double)(Data.Length - 1)));
                Plot.PeData.Y[0, Point] = (float)Data[Point];
            }

            Plot.PePlot.DataShadows = DataShadows.Shadows;
            Plot.PeUserInterface.Allow.FocalRect = false;
            Plot.PeGrid.LineControl = GridLineControl.Both;
            Plot.PeGrid.Style = GridStyle.Dot;
            Plot.PeUserInterface.Allow.Zooming = AllowZooming.HorzAndVert;
            Plot.PeUserInterface.Allow.ZoomStyle = ZoomStyle.Ro2Not;
            Plot.PeUserInterface.Scrollbar.MouseDraggingX = true;
            Plot.PeUserInterface.Scrollbar.MouseDraggingY = true;
            Plot.PeUserInterface.HotSpot.Data = true;

            // Titles and legend
            Plot.PeString.MainTitle = Title;
            Plot.PeString.SubTitle = "";
            Plot.PeString.YAxisLabel = YAxisLabel;
            Plot.PeString.XAxisLabel = XAxisLabel;
            Plot.PeString.SubsetLabels[0] = "";
            Plot.PeColor.SubsetColors[0] = Colors.DarkGray;
            Plot.PeLegend.SubsetLineTypes[0] = LineType.MediumSolid;
            Plot.PeLegend.SubsetPointTypes[0] = PointType.DotSolid;
            Plot.PeLegend.SimplePoint = true;
            Plot.PeLegend.SimpleLine = true;
            Plot.PeLegend.Style = LegendStyle.OneLine;
            Plot.PeGrid.Option.MultiAxisStyle = MultiAxisStyle.SeparateAxes;
            Plot.PePlot.Option.GradientBars = 8;
            Plot.PeConfigure.TextShadows = TextShadows.BoldText;

            // Fonts
            Plot.PeFont.MainTitle.Bold = mTitleFont.FontValue.Bold;
            Plot.PeFont.MainTitle.Italic = mTitleFont.FontValue.Italic;
            Plot.PeFont.MainTitle.Font = mTitleFont.FontValue.Name;
            Plot.PeFont.SubTitle.Bold = mTitleFont.FontValue.Bold;
            Plot.PeFont.SubTitle.Italic = mTitleFont.FontValue.Italic;
            Plot.PeFont.SubTitle.Font = mTitleFont.FontValue.Name;
            Plot.PeFont.Label.Bold = mLabelFont.FontValue.Bold;
            Plot.PeFont.Label.Italic = mLabelFont.FontValue.Italic;
            Plot.PeFont.Label.Font = mLabelFont.FontValue.Name;

            // With auto-scaling off, the data values are plotted as given.
            Plot.PeData.AutoScaleData = false;
            Plot.PePlot.Option.LineShadows = true;
            Plot.FontSize = (Double)mTitleFont.FontValue.Size;
            Plot.PeUserInterface.Scrollbar.ScrollingHorzZoom = true;
            Plot.PeData.Precision = DataPrecision.OneDecimal;
            Plot.PeColor.BitmapGradientMode = false;
            Plot.PeColor.QuickStyle = QuickStyle.LightShadow;
            // Precision and DataShadows were assigned earlier in this method. These later values
            // are the ones in effect.
            Plot.PeData.Precision = DataPrecision.NoDecimals;
            Plot.PeGrid.InFront = true;
            Plot.PePlot.Method = SGraphPlottingMethod.PointsPlusLine;
            Plot.PePlot.DataShadows = DataShadows.ThreeDimensional;
            Plot.PeColor.Desk = mDeskColor;

            // Export
            Plot.PeSpecial.DpiX = 600;
            Plot.PeSpecial.DpiY = 600;
            Plot.PeUserInterface.Dialog.ExportSizeDef = ExportSizeDef.NoSizeOrPixel;
            Plot.PeUserInterface.Dialog.ExportTypeDef = ExportTypeDef.Png;
            Plot.PeUserInterface.Dialog.ExportDestDef = ExportDestDef.Clipboard;
            Plot.PeUserInterface.Dialog.ExportUnitXDef = "";
            Plot.PeUserInterface.Dialog.ExportUnitYDef = "";
            Plot.PeUserInterface.Dialog.ExportImageDpi = 300;
            Plot.PeConfigure.RenderEngine = RenderEngine.Direct2D;
            Plot.PeConfigure.AntiAliasGraphics = true;
            Plot.PeConfigure.AntiAliasText = true;

            // Applies all of the property changes above and rebuilds the cached image before the
            // repaint that Invalidate requests.
            Plot.PeFunction.Reinitialize();
            Plot.PeFunction.ReinitializeResetImage();
            Plot.Visibility = System.Windows.Visibility.Visible;
            Plot.Invalidate();
        }

        private void mMyCheckBox_Click(object sender, RoutedEventArgs e)
        {
            // Collapsed, unlike Hidden, frees the plot's layout space. UpdateLayout then runs the
            // measure and arrange pass at once instead of waiting for the next one. The other
            // checkbox handlers follow the same pattern: Vy goes with mPlot3, Vx with mPlot1, Mx
            // with mPlot2 and Bearing with mPlot5.
            if (this.mMyCheckBox.IsChecked.Value == true)
            {
                this.mPlot4.Visibility = System.Windows.Visibility.Visible;
            }
            else
            {
                this.mPlot4.Visibility = System.Windows.Visibility.Collapsed;
            }

            this.UpdateLayout();
        }
        private void mVyCheckBox_Click(object sender, RoutedEventArgs e)
        {
            if (this.mVyCheckBox.IsChecked.Value == true)
            {
                this.mPlot3.Visibility = System.Windows.Visibility.Visible;
            }
            else
            {
                this.mPlot3.Visibility = System.Windows.Visibility.Collapsed;
            }

            this.UpdateLayout();
        }
        private void mVxCheckBox_Click(object sender, RoutedEventArgs e)
        {
            if (this.mVxCheckBox.IsChecked.Value == true)
            {
                this.mPlot1.Visibility = System.Windows.Visibility.Visible;
            }
            else
            {
                this.mPlot1.Visibility = System.Windows.Visibility.Collapsed;
            }

            this.UpdateLayout();
        }
        private void mMxCheckBox_Click(object sender, RoutedEventArgs e)
        {
            if (this.mMxCheckBox.IsChecked.Value == true)
            {
                this.mPlot2.Visibility = System.Windows.Visibility.Visible;
            }
            else
            {
                this.mPlot2.Visibility = System.Windows.Visibility.Collapsed;
            }

            this.UpdateLayout();
        }
        private void mBearingCheckBox_Click(object sender, RoutedEventArgs e)
        {
            if (this.mBearingCheckBox.IsChecked.Value == true)
            {
                this.mPlot5.Visibility = System.Windows.Visibility.Visible;
            }
            else
            {
                this.mPlot5.Visibility = System.Windows.Visibility.Collapsed;
            }

            this.UpdateLayout();
        }

        private void PlateMomentShearPopup_Loaded(object sender, RoutedEventArgs e)
        {
            Double allottedWidth;
            // The font is applied before measuring, because the widths computed below depend on
            // it. ActualWidth is known by Loaded, so it can be used here.
            IXRARIX.UI.Utilities.TextUtility.SetTextBlockFont(this.mTextFont.FontValue, this.mCoordinateText);
            IXRARIX.UI.Utilities.TextUtility.SetTextBlockFont(this.mTextFont.FontValue, this.mResultCaseText);

            // Coordinates, Resultcase
            allottedWidth = ((this.ActualWidth - this.mGrid.Margin.Left) - this.mGrid.Margin.Right) / 2.0;
            if (ComputeDesiredTextBlockWidth(mCoordinateText) > allottedWidth)
            {
                // Adds "..." and then trims one character of the text per pass. Each pass keeps
                // all but the last four characters, which are one original character plus the old
                // "...", and adds "..." again: "ABCDEFG..." becomes "ABCDEF...". Trimming stops
                // once the text is no wider than 95% of its share, so with a 400 share the target
                // is 380. It also stops when only four characters remain, such as "A...".
                mCoordinateText.Text += "...";
                while (ComputeDesiredTextBlockWidth(mCoordinateText) > allottedWidth * 0.95 && mCoordinateText.Text.Length >= 5)
                    mCoordinateText.Text = mCoordinateText.Text.Substring(0, mCoordinateText.Text.Length - 4) + "...";
            }

            if (ComputeDesiredTextBlockWidth(mResultCaseText) > allottedWidth)
            {
                mResultCaseText.Text += "...";
                while (ComputeDesiredTextBlockWidth(mResultCaseText) > allottedWidth * 0.95 && mResultCaseText.Text.Length >= 5)
                    mResultCaseText.Text = mResultCaseText.Text.Substring(0, mResultCaseText.Text.Length - 4) + "...";
            }

            // Engineer, Project
            allottedWidth = ((this.ActualWidth - this.mGrid.Margin.Left) - this.mGrid.Margin.Right) * 0.67;
            if (ComputeDesiredTextBlockWidth(mProjectTitle) > allottedWidth)
            {
                mProjectTitle.Text += "...";
                while (ComputeDesiredTextBlockWidth(mProjectTitle) > allottedWidth * 0.95 && mProjectTitle.Text.Length >= 5)
                    mProjectTitle.Text = mProjectTitle.Text.Substring(0, mProjectTitle.Text.Length - 4) + "...";
            }

            allottedWidth = ((this.ActualWidth - this.mGrid.Margin.Left) - this.mGrid.Margin.Right) * 0.33;
            if (ComputeDesiredTextBlockWidth(mEngineerName) > allottedWidth)
            {
                mEngineerName.Text += "...";
                while (ComputeDesiredTextBlockWidth(mEngineerName) > allottedWidth * 0.95 && mEngineerName.Text.Length >= 5)
                    mEngineerName.Text = mEngineerName.Text.Substring(0, mEngineerName.Text.Length - 4) + "...";
            }
        }
    }
}
