/*
 * Draws a single interaction curve for a concrete section with the ProEssentials chart and can
 * also export it as an image. A change notification or a setter calls Work, which calls
 * BuildDiagram to slice the project's interaction surface or take the diagram for the visible
 * result case. SetupGraph then converts the diagram into display units and stores titles, axis
 * marks and optional load-demand markers in the PlotBase fields. Change copies those fields into
 * the chart control. The control's annotation list keeps one extra slot after the demand markers,
 * and Pesgo1_MouseMove rewrites that slot as a hover label.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Gigasoft.ProEssentials.Enums;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Analysis;
using IXRARIX.ConcreteSection.Data.Results;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.Core.Units;
using IXRARIX.UI.Graphics.Plotting;

namespace IXRARIX.ConcreteSection.Graphics.Views
{
    /// <summary>
    /// MomentView shows one curve at a time, and the Type property decides whether it is a moment-X
    /// slice, a moment-Y slice, a bending slice or a result-plane diagram.
    /// </summary>
    public class MomentView : IXRARIX.UI.Graphics.Plotting.PlotBase, ICSPlot, IPlotBase, IFlyByPlot
    {
        /// <summary>
        /// Set by data, unit, project and analysis changes, so that a later Window change knows the
        /// plot needs rebuilding.
        /// </summary>
        bool mDirty;
        /// <summary>
        /// Keeps the last diagram that Work built, so that hover labels can look up the strain and
        /// phi at the hovered point index.
        /// </summary>
        InteractionDiagram mDiagram;

        public DiagramType Type
        {
            get
            {
                return mType;
            }
            set
            {
                mType = value;
            }
        }

        DiagramType mType;

        public bool FlyByLabels
        {
            get
            {
                return mFlyByLabels;
            }
            set
            {
                mFlyByLabels = value;
            }
        }

        bool mFlyByLabels;

        /// <summary>
        /// Setting the offset rebuilds the slice at the new level. If slicing fails, a message is
        /// shown and the earlier offset is put back before the plot refreshes.
        /// </summary>
        public double Offset
        {
            get => mOffset;
            set
            {
                // The old value is kept so it can be restored, because BuildDiagram reads Offset
                // and needs the new value already in place.
                var savedOffset = mOffset;
                mOffset = value;
                if (BuildDiagram() == null)
                {
                    MessageBox.Show("Slice failed at the requested offset (beyond the bounds of the surface?).");
                    mOffset = savedOffset;
                }
                // Runs in both the success and the failure case, so the plot is redrawn from
                // whatever offset is now stored.
                Work();
            }
        }

        double mOffset;

        /// <summary>
        /// Turning demand markers on or off rebuilds the whole plot straight away through Work.
        /// </summary>
        public bool PlotDemands
        {
            get => mPlotDemands;
            set
            {
                mPlotDemands = value;
                Work();
            }
        }

        bool mPlotDemands;

        /// <summary>
        /// Takes its title and data fonts from the user preferences.
        /// </summary>
        public MomentView()
        {
            mTitleFont = Preferences.PlotTitleFont;
            mPlotDataFont = Preferences.PlotDataFont;
            // Starts dirty, so the first Window change notification builds the plot.
            mDirty = true;
            FlyByLabels = false;
            mPlotDemands = false;
        }

        /// <summary>
        /// Sends the preview to the main window's tabbed frame, using its SwitchToPrintPreview
        /// callback.
        /// </summary>
        public override void PrintPreview(bool justPrint = false)
        {
            this.PrintPreview(((MainWindow)Application.Current.MainWindow).TabbedWindowFrame.SwitchToPrintPreview, justPrint);
        }

        /// <summary>
        /// Decides, from the kind of change, whether the plot must be rebuilt now, deferred or left
        /// alone. Hidden or disabled views, and projects without an open project or active text
        /// report, are ignored.
        /// </summary>
        public void OnChange(Change change, bool isVisible)
        {
            if (isVisible == false || IsEnabled == false)
                return;
            if (!Controller.IsProjectOpen || Controller.ActiveTextReport == null)
                return;
            switch (change.Type)
            {
                // The Project label has no body, so it falls through and is treated the same as
                // Data, Units and AnalysisDone: mark dirty and rebuild.
                case ChangeType.Project:

                case ChangeType.Data:
                case ChangeType.Units:
                case ChangeType.AnalysisDone:
                    mDirty = true;
                    break;
                case ChangeType.Save:
                case ChangeType.Criteria:
                case ChangeType.Selection:
                    return;
                // A Window change, such as the view becoming active, rebuilds only when an earlier
                // change has marked the plot dirty.
                case ChangeType.Window:
                    if (mDirty == false)
                        return;
                    break;
                default:
                    return;
            }
            Work();
        }

        /// <summary>
        /// When BuildDiagram returns null, the chart keeps its current content and the inspector is
        /// not refreshed.
        /// </summary>
        void Work()
        {
            mDiagram = BuildDiagram();
            if (mDiagram != null)
            {
                SetupGraph(mDiagram);
                ((MainWindow)(Application.Current.MainWindow)).ProjectManager.InteractionGraphInspector.Refresh();
            }
        }

        /// <summary>
        /// Picks the diagram source from Type. The three slice types cut the project surface at
        /// Offset. ResultDiagram ignores Offset and uses the result case chosen in the result
        /// filter. Without a surface, or for any other type, it returns null.
        /// </summary>
        InteractionDiagram BuildDiagram()
        {
            var surface = Controller.Project.Surface;
            if (surface == null)
                return null;
            if (Type == DiagramType.MomentX)
                return InteractionSlicer.MX(surface, Offset);
            if (Type == DiagramType.MomentY)
                return InteractionSlicer.MY(surface, Offset);
            if (Type == DiagramType.Bending)
                return InteractionSlicer.PureBending(surface, Offset);
            if (Type == DiagramType.ResultDiagram)
            {                
                return Controller.Project.Diagram(IXRARIX.ConcreteSection.Filters.ResultFilter.Filter.VisibleResultCase);
            }
            return null;
        }

        ETUnit XUnit => ETUnit.MOMENT_UNIT;

        /// <summary>
        /// The vertical axis shows axial force for the moment-X and moment-Y slices, and moment for
        /// the bending and result-plane diagrams. The horizontal axis is always moment.
        /// </summary>
        ETUnit YUnit
        {
            get
            {
                switch (this.Type)
                {
                    case DiagramType.MomentX:
                    case DiagramType.MomentY:
                        return ETUnit.FORCE_UNIT;
                    case DiagramType.Bending:
                    case DiagramType.ResultDiagram:
                        return ETUnit.MOMENT_UNIT;
                }
                return ETUnit.MOMENT_UNIT;
            }
        }

        /// <summary>
        /// Bending and result diagrams plot ϕMnx across and ϕMny up. Moment-Y slices put ϕMny on
        /// the horizontal axis instead.
        /// </summary>
        string XName
        {
            get
            {
                switch (this.Type)
                {
                    case DiagramType.MomentX:
                    case DiagramType.Bending:
                    case DiagramType.ResultDiagram:
                        return "ϕMnx";
                    case DiagramType.MomentY:
                        return "ϕMny";
                }
                return null;
            }
        }

        string YName
        {
            get
            {
                switch (this.Type)
                {
                    case DiagramType.MomentX:
                    case DiagramType.MomentY:
                        return "ϕPn";
                    case DiagramType.Bending:
                    case DiagramType.ResultDiagram:
                        return "ϕMny";
                }
                return null;
            }
        }

        /// <summary>
        /// Any type other than the four listed returns null.
        /// </summary>
        public override string PlotStyle
        {
            get
            {
                switch (this.Type)
                {
                    case DiagramType.MomentX:
                        return "Moment X Interaction";
                    case DiagramType.MomentY:
                        return "Moment Y Interaction";
                    case DiagramType.Bending:
                        return "Pure Bending Interaction";
                    case DiagramType.ResultDiagram:
                        return "Result Plane Interaction";
                    default:
                        return null;
                }
            }
        }

        /// <summary>
        /// Converts an InteractionDiagram into display units and stores it in the PlotBase fields,
        /// then calls Change to push it to the chart. Null input or input of another type does
        /// nothing. Demand markers come from the factored loads. For example, on a moment-X slice a
        /// load with MX 50 and P 200 becomes a marker at (50 × moment factor, 200 × force factor),
        /// labelled with its equation.
        /// </summary>
        public override void SetupGraph(object _diagram, string fileName = null, int width = 0, int height = 0)
        {
            if (_diagram == null)
                return;
            InteractionDiagram diagram = _diagram as InteractionDiagram;
            if (diagram == null)
                return;
            ClearGraphData();
            // build titles
            string[] titles = { "", "", "", "", "" };
            // main title
            string mainTitle = Controller.SmartProjectTitle;
            // The subtitle names the slice and the level it was cut at. DiagramName throws for any
            // diagram type it does not recognise.
            var (name, specifier) = DiagramName(diagram);
            int subtitleCount = 3;
            titles[0] = "||";
            titles[1] = "|" + name + "|";
            titles[2] = "|" + specifier + "|";
            SetTitles(mainTitle, titles, subtitleCount);
            // Sets up one subset with count points. When SetupGraphCounts refuses, the graph is
            // left cleared.
            int count = diagram.XValues.Count();
            // Later, yArray is sized from this X count, so YValues must hold no more entries than
            // XValues.
            if (SetupGraphCounts(1, count, 2, false) == false)
            {
                return;
            }
            var xValues = diagram.XValues;
            var yValues = diagram.YValues;
            // Places the horizontal axis marks at the smallest and largest moments, in display
            // units. Min and Max throw if the diagram has no points.
            SetXAnnotations(1, Unit.unitFactor(XUnit) * xValues.Min(), "");
            SetXAnnotations(2, Unit.unitFactor(XUnit) * xValues.Max(), "");
            // setup arrays
            var xArray = new double[count];
            // Each raw value is multiplied by the unit factor, so everything the chart receives is
            // already in the user's units.
            int i = 0;
            foreach (var v in xValues)
            {
                xArray[i] = Unit.unitFactor(XUnit) * v;
                i++;
            }
            SetDataPoints(0, xArray, XName, XUnit);
             // y value
            var yArray = new double[count];
            i = 0;
            foreach (var v in yValues)
            {
                yArray[i] = Unit.unitFactor(YUnit) * v;
                i++;
            }
            SetDataPoints(1, yArray, YName, YUnit);
            // Each tuple is (x, y, label) in display units. The list is passed even when empty, so
            // stale markers are replaced.
            var annotations = new List<Tuple<double,double,string>>();
            if (PlotDemands)
            {
                foreach (var d in Controller.Project.LoadManager.FactoredLoads)
                {
                    Tuple<double,double,string> pair = null;
                    switch (Type)
                    {
                        case DiagramType.MomentX:
                            // Every factored load is placed on the same axes as the curve: MX or
                            // MY against P for slices, and MX against MY for bending.
                            pair = Tuple.Create(Unit.unitFactor(XUnit) * d.MX, Unit.unitFactor(YUnit) * d.P, d.EffectiveEquation);
                            break;
                        case DiagramType.MomentY:
                            pair = Tuple.Create(Unit.unitFactor(XUnit) * d.MY, Unit.unitFactor(YUnit) * d.P, d.EffectiveEquation);
                            break;
                        case DiagramType.Bending:
                            pair = Tuple.Create(Unit.unitFactor(XUnit) * d.MX, Unit.unitFactor(YUnit) * d.MY, d.EffectiveEquation);
                            break;
                        case DiagramType.ResultDiagram:
                            // On a result-plane diagram, only the load whose case matches the
                            // visible result case's demand is marked, because the diagram belongs
                            // to that one case.
                            if (d.CaseID == IXRARIX.ConcreteSection.Filters.ResultFilter.Filter.VisibleResultCase?.Demand?.CaseID)
                                pair = Tuple.Create(Unit.unitFactor(XUnit) * d.MX, Unit.unitFactor(YUnit) * d.MY, d.EffectiveEquation);
                            break;
                        default:
                            continue;
                    }
                    if (pair != null)
                    {
                        annotations.Add(pair);
                    }
                }
                // With no factored loads at all, a single text marker at the origin reports this
                // instead.
                if (Controller.Project.LoadManager.FactoredLoads.Any() == false)
                {
                    annotations.Add(Tuple.Create(0.0, 0.0, "No Applied Loads"));
                }
            }
            SetDataPointAnnotations(annotations, Colors.Blue);
            Change(); // do the actual assignment to the graph here.
        }

        (string, string) DiagramName(InteractionDiagram diagram)
        {
            // Builds the subtitle pair as a name and the level it was cut at, formatted with
            // units. Moment-X slices are cut at a fixed MY, moment-Y slices at a fixed MX, and
            // bending diagrams at a fixed P. Surface has no level.
            switch (diagram.Type)
            {
                case DiagramType.MomentX:
                    return ("Moment-X Interaction", "@ MY = " + Show(ETUnit.MOMENT_UNIT, diagram.Offset));
                case DiagramType.MomentY:
                    return ("Moment-Y Interaction", "@ MX = " + Show(ETUnit.MOMENT_UNIT, diagram.Offset));
                case DiagramType.Bending:
                case DiagramType.ResultDiagram:
                    return ("Bending Interaction", "@ P = " + Show(ETUnit.FORCE_UNIT, diagram.Offset));
                case DiagramType.Surface:
                    return ("Interaction Surface", "");
                default:
                    throw new Core.Utility.IXRARIXException("Add a new diagram type?");
            }
        }

        /// <summary>
        /// Formats a value in the given unit with the unit label attached.
        /// </summary>
        static string Show(ETUnit unit, double offset)
        {
            return Unit.show(unit, offset, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.SHOW_UNIT);
        }

        /// <summary>
        /// Renders the first project diagram whose type matches this view. The bitmap passes
        /// through the system clipboard, which is cleared afterwards. Returns null when the project
        /// has no diagram of this type.
        /// </summary>
        public override BitmapSource GetImage()
        {
            var diagram = Controller.Project.InteractionDiagrams.FirstOrDefault(d => d.Type == Type);
            if (diagram != null)
            {
                SetupGraph(diagram);
                Pesgo1.PeFunction.Image.BitmapToClipboard(1024, 1024);
                var image = System.Windows.Clipboard.GetImage();
                System.Windows.Clipboard.Clear();
                return image;
            }
            return null;
        }

        // Find the moment unity thingy and get a printable image from it.
        public BitmapSource GetMomentUnityImage(int resultTag)
        {
            // Looks up the result case by tag. If no case matches, null is passed on and the image
            // is produced only if Diagram still returns something.
            ResultCase resultCase = Controller.Project.Results.FirstOrDefault(r => r.Tag == resultTag);
            InteractionDiagram diagram = Controller.Project.Diagram(resultCase);
            if (diagram != null)
            {
                // Setting PlotDemands runs Work straight away, so the markers are in place before
                // the export.
                bool save = this.PlotDemands;
                this.PlotDemands = true;

                ResultCase saved = IXRARIX.ConcreteSection.Filters.ResultFilter.Filter.VisibleResultCase;
                // The visible result case is switched temporarily, so SetupGraph marks only this
                // case's demand on the result-plane diagram.
                IXRARIX.ConcreteSection.Filters.ResultFilter.Filter.VisibleResultCase = resultCase;

                this.SetupGraph(diagram);
                Pesgo1.PeFunction.Image.BitmapToClipboard(1024, 1024);
                var image = System.Windows.Clipboard.GetImage();
                System.Windows.Clipboard.Clear();

                // The case is restored before PlotDemands. The rebuild that the PlotDemands setter
                // triggers therefore runs against the user's own selection again.
                IXRARIX.ConcreteSection.Filters.ResultFilter.Filter.VisibleResultCase = saved;
                this.PlotDemands = save;
                return image;
            }
            return null;
        }

        /// <summary>
        /// Copies the PlotBase fields that SetupGraph filled into the ProEssentials control. In
        /// order, it resets the control, writes the curve, sets the axis ranges, writes the demand
        /// markers and the spare hover slot, and then renders. It assumes SetupGraph has filled the
        /// X array, the first data array, the titles and the annotations.
        /// </summary>
        void Change()
        {
            // Forces a single subgraph with no max/min pairing, so doubleSize below stays 1 for
            // this view.
            m_nSubGraphs = 1;
            m_bMaxMinPlot = false;
            CreateGraph();
            if (Pesgo1 == null)
                return;
            // The bResetting flag is raised around Reset and Reinitialize, for PlotBase handlers
            // that check it during the reset.
            bResetting = true;
            Pesgo1.PeFunction.Reset();
            Pesgo1.PeFunction.Reinitialize();
            Pesgo1.PeConfigure.PrepareImages = true;
            bResetting = false;
            LoadCurrentSettings();

            Annotations = true;
            Pesgo1.PeAnnotation.Graph.X.Clear();
            Pesgo1.PeAnnotation.Graph.Y.Clear();
            Pesgo1.PeAnnotation.Graph.Type.Clear();
            Pesgo1.PeAnnotation.Graph.Text.Clear();
            Pesgo1.PeAnnotation.Graph.Axis.Clear();

            Pesgo1.PeAnnotation.Graph.Bold.Clear();
            Pesgo1.PeAnnotation.Graph.InFront.Clear();
            Pesgo1.PeAnnotation.Graph.Font.Clear();
            Pesgo1.PeAnnotation.Graph.FontSize.Clear();
            Pesgo1.PeAnnotation.Graph.Color.Clear();

            // Makes graph annotations and data points hot spots, so the mouse-move handler can
            // identify the hovered curve point or marker.
            Pesgo1.PeUserInterface.HotSpot.GraphAnnotation = (AnnotationHotSpot)2;
            Pesgo1.PeAnnotation.Graph.Moveable = true;
            Pesgo1.PeUserInterface.HotSpot.Data = true;
            Pesgo1.PeUserInterface.Cursor.MouseCursorControl = true;

            Pesgo1.PeGrid.WorkingAxis = 0;

            // Uses the plotting method registered for the first subset's unit, if there is one.
            // Otherwise the control keeps its default.
            var units = m_pDataUnits[0];
            if (mPlottingMethods.Any(m => m.Key == units))
            {
                Pesgo1.PePlot.Method = mPlottingMethods[units];
            }

            Pesgo1.PeConfigure.PrepareImages = true;
            // Points is set to m_nPointCount × doubleSize. With the single-curve setup above, this
            // is just the point count.
            int doubleSize = 1;
            if (m_bMaxMinPlot)
                doubleSize = 2;

            // setup pro essentials graph
            Pesgo1.PeConfigure.PrepareImages = true;
            Pesgo1.PeData.Subsets = m_nSubGraphs;
            Pesgo1.PeData.Points = m_nPointCount * doubleSize;

            Pesgo1.PeData.NullDataValueX = PlotBase.NULL_VALUE;
            Pesgo1.PeData.NullDataValue = PlotBase.NULL_VALUE;

            int iNoLegendSubset = -1;
            Pesgo1.PeLegend.SubsetsToLegend[0] = iNoLegendSubset;

            Pesgo1.PeConfigure.BorderTypes = TABorder.SingleLine;

            Pesgo1.PeColor.TickColor = Colors.Gray;
            // The title font is applied to the control itself, and the data font only to labels.
            if (mTitleFont != null)
            {
                Pesgo1.FontWeight = mTitleFont.FontValue.Bold ? FontWeights.Bold : FontWeights.Medium;
                Pesgo1.FontStyle = mTitleFont.FontValue.Italic ? FontStyles.Italic : FontStyles.Normal;
                Pesgo1.FontFamily = new FontFamily(mTitleFont.FontValue.Name);
                Pesgo1.FontSize = mTitleFont.FontValue.Size;
            }
            if (mPlotDataFont != null)
            {
                Pesgo1.PeFont.Label.Bold = mPlotDataFont.FontValue.Bold;
                Pesgo1.PeFont.Label.Italic = mPlotDataFont.FontValue.Italic;
                Pesgo1.PeFont.Label.Font = mPlotDataFont.FontValue.Name;
            }
            // Error Checking
            Core.Utility.Debugging.AssertCondition(m_pXArray != null, "Null x data in member view");
            Core.Utility.Debugging.AssertCondition(m_pDataArray[0] != null, "Null y data in member view");
            float yData;
            float xValue;
            bool bPositiveY = false;
            bool bNegativeY = false;
            // plot x and y data
            for (int Index = 0; Index < m_nPointCount; Index++)
            {
                // This pass writes the curve and records which signs the Y data takes. The later
                // loop writes the points again, with near-zero values snapped to zero.
                xValue = (float)m_pXArray[Index];
                Pesgo1.PeData.X[0, Index] = xValue;

                yData = (float)m_pDataArray[0][Index];
                Pesgo1.PeData.Y[0, Index] = yData;

                if (yData > 0)
                    bPositiveY = true;
                if (yData < 0)
                    bNegativeY = true;
            }
            // Starts at zero, so an all-positive curve gets a Y minimum of 0 and an all-negative
            // curve a Y maximum of 0. The explicit bounds set further down then replace these.
            double dScaleY = 0.0;

            // modify the bounding if it seems appropriate
            Pesgo1.PeGrid.Configure.YAxisScaleControl = (ScaleControl)1;
            if (bPositiveY && !bNegativeY)
            {
                Pesgo1.PeGrid.WorkingAxis = 0;
                Pesgo1.PeGrid.Configure.ManualScaleControlY = ManualScaleControl.Min;
                Pesgo1.PeGrid.Configure.ManualMinY = dScaleY;
            }
            else if (!bPositiveY && bNegativeY)
            {
                Pesgo1.PeGrid.WorkingAxis = 0;
                Pesgo1.PeGrid.Configure.ManualScaleControlY = ManualScaleControl.Max;
                Pesgo1.PeGrid.Configure.ManualMaxY = dScaleY;
            }
            else
            {
                Pesgo1.PeGrid.WorkingAxis = 0;
                Pesgo1.PeGrid.Configure.ManualScaleControlY = ManualScaleControl.None;
            }
            // Each subset is placed on its own axis group of size 1.
            for (int Index = 0; Index < m_nSubGraphs; Index++)
            {
                Pesgo1.PeGrid.MultiAxesSubsets[Index] = 1;
            }
            Pesgo1.PeGrid.Option.MultiAxesSeparators = (MultiAxesSeparators)4;
            Pesgo1.PeGrid.Option.MultiAxisStyle = (MultiAxisStyle)1;
            SetupSubgraphColors();

            Pesgo1.PeGrid.WorkingAxis = 0;
            Pesgo1.PeString.MainTitle = "";
            Pesgo1.PeString.SubTitle = "";
            // Subtitle entries 1 onward go to the top subtitles, and entry 0 goes to the second
            // bottom title.
            for (int i = 1; i < m_nSubTitles; i++)
                Pesgo1.PeString.MultiSubTitles[i - 1] = m_pSubTitles[i];
            Pesgo1.PeString.MultiBottomTitles[0] = "||";
            Pesgo1.PeString.MultiBottomTitles[1] = m_pSubTitles[0];

            // set the x axis title
            string buf = m_pXTitle + " (" + m_pXUnit + ")";
            Pesgo1.PeString.XAxisLabel = buf;

            // set the subset specific y axis title and color
            Pesgo1.PeGrid.WorkingAxis = 0;
            Pesgo1.PeData.ScaleForYData = 0;
            Pesgo1.PeColor.YAxis = Colors.Black;
            buf = m_pDataTitles[0] + " (" + Unit.showUnit(m_pDataUnits[0]) + ")";
            Pesgo1.PeString.YAxisLabel = buf;
            Pesgo1.PeString.SubsetLabels[0] = buf;

            float size = 0.75f;
            Pesgo1.PeFont.SizeGridNumberCntl = size;

            // set scrollbar properties
            Pesgo1.PeUserInterface.Scrollbar.ScrollingHorzZoom = false;
            Pesgo1.PeUserInterface.Scrollbar.ScrollingVertZoom = false;
            // general settings for allowing zooming,scale setting
            Pesgo1.PeUserInterface.Allow.Zooming = AllowZooming.HorzAndVert;
            Pesgo1.PeUserInterface.Dialog.Subsets = false;
            Pesgo1.PeUserInterface.Menu.AnnotationControl = true;
            // x-axis annot text
            Pesgo1.PeFont.AxesAnnotationTextSize = DATATEXTSIZE;
            Color TextColor = Pesgo1.PeColor.Text;
            for (int Index = 0; Index < m_nXAnnotations; Index++)
            {
                double dAnnot = m_pXAnnotationLocations[Index];
                Pesgo1.PeAnnotation.Axis.XColor[Index] = TextColor;
                Pesgo1.PeAnnotation.Axis.X[Index] = dAnnot;
                Pesgo1.PeAnnotation.Axis.XText[Index] = m_pXAnnotations[Index];
            }

            Pesgo1.PeUserInterface.Menu.MaxDataPrecision = 7;
            Pesgo1.PeUserInterface.Allow.Popup = true;
            Pesgo1.PeUserInterface.Allow.Customization = true;
            int nAnnotationCount = 0;

            Pesgo1.PeFont.GraphAnnotationTextSize = 85;
            Pesgo1.PeAnnotation.InFront = true;
            // The sentinels ±1e10 are widened by the first real point and then tracked through the
            // curve and the demand markers, so they give the axis limits.
            double maxX = -1.0e10;
            double minX = 1.0e10;
            double maxY = maxX;
            double minY = minX;

            // With max/min pairing on, the second half of the points runs backwards to close a
            // loop. For example, with 4 points, index 5 gives first = 12 − 5 − 1 = 6 and second =
            // 8 − 5 − 1 = 2. Here pairing is off, so first = second = Index.
            for (int Index = 0; Index < m_nPointCount * doubleSize; Index++)
            {
                int first;
                int second;
                if (m_bMaxMinPlot == false)
                {
                    first = Index;
                    second = Index;
                }
                else
                {
                    // Only reached with pairing on, which this method turned off at the start.
                    if (Index >= m_nPointCount)
                    {
                        first = 3 * m_nPointCount - Index - 1;
                    }
                    else
                    {
                        first = Index;
                    }
                    if (Index >= m_nPointCount)
                    {
                        second = 2 * m_nPointCount - Index - 1;
                    }
                    else
                    {
                        second = Index;
                    }
                }
                var sn = (float)m_pXArray[second];
                Pesgo1.PeData.X[0, Index] = sn;
                maxX = Math.Max(maxX, sn);
                minX = Math.Min(minX, sn);
                var buff = (float)m_pDataArray[0][first];
                // Y values below 1e-5 in magnitude are written as exactly 0, both to the chart and
                // back into m_pDataArray. Hover labels then show 0 rather than float noise.
                if (Math.Abs(buff) < 0.00001)
                    buff = 0.0f;
                maxY = Math.Max(maxY, buff);
                minY = Math.Min(minY, buff);
                Pesgo1.PeData.Y[0, Index] = buff;
                m_pDataArray[0][first] = buff;
                m_pXArray[second] = (float)m_pXArray[second];
            }
            // The range and maximum recorded here cover the curve only, because the demand markers
            // are folded in afterwards.
            m_pDataRange[0] = maxY - minY;
            m_pDataMax[0] = maxY;

            // Put the markers of runtime demands above the gridlines.
            if (m_PointAnnotations != null && m_PointAnnotations.Length > 0)
            {
                // Widens the limits to take in every demand marker, so no marker lands outside the
                // axes.
                foreach (var xy in m_PointAnnotations)
                {
                    var x = xy.Item1;
                    maxX = Math.Max(maxX, x);
                    minX = Math.Min(minX, x);

                    var y = xy.Item2;
                    maxY = Math.Max(maxY, y);
                    minY = Math.Min(minY, y);
                }
            }

            // Each axis is padded by a twentieth of its span. For example, x from −100 to 300
            // gives a pad of 20 and limits of −120 to 320.
            var xPad = (maxX - minX) / 20;
            Pesgo1.PeGrid.Configure.XAxisScaleControl = (ScaleControl)1;
            for (int Index = 0; Index < m_nSubGraphs; Index++)
            {
                Pesgo1.PeGrid.WorkingAxis = Index;
                Pesgo1.PeGrid.Configure.ManualScaleControlX = ManualScaleControl.MinMax;
                dScaleY = minX - xPad;
                Pesgo1.PeGrid.Configure.ManualMinX = dScaleY;
                dScaleY = maxX + xPad;
                Pesgo1.PeGrid.Configure.ManualMaxX = dScaleY;
            }

            // Same padding rule for Y. These MinMax bounds replace the sign-based setting made
            // earlier.
            var yPad = (maxY - minY) / 20;
            Pesgo1.PeGrid.Configure.YAxisScaleControl = (ScaleControl)1;
            for (int Index = 0; Index < m_nSubGraphs; Index++)
            {
                Pesgo1.PeGrid.WorkingAxis = Index;
                Pesgo1.PeGrid.Configure.ManualScaleControlY = ManualScaleControl.MinMax;
                dScaleY = minY - yPad;
                Pesgo1.PeGrid.Configure.ManualMinY = dScaleY;
                dScaleY = maxY + yPad;
                Pesgo1.PeGrid.Configure.ManualMaxY = dScaleY;
            }

            // Marks the curve as an obstacle, so annotation text is laid out away from the line,
            // using the listed text angles and dodge distance.
            Pesgo1.PeAnnotation.Graph.SubsetObstacles[0] = true;
            // Set the text to locate above the points for specified annotations
            int[] iTextLocations = { 315, 270, 275, 0, 45, 85, 005, 95 };
            Pesgo1.PeAnnotation.Graph.TextLocation.Clear();
            Pesgo1.PeAnnotation.Graph.TextLocation.CopyFrom(iTextLocations);
            Pesgo1.PeAnnotation.Graph.TextDodge = 20;

            // Add these points in with the normal points.
            if (m_PointAnnotations != null && m_PointAnnotations.Length > 0)
            {
                // Demand markers fill annotation slots 0 to n−1, styled with the data font and the
                // point annotation colour.
                foreach (var xy in m_PointAnnotations)
                {
                    Pesgo1.PeAnnotation.Graph.SizeCntl = 0.5;
                    Pesgo1.PeAnnotation.Graph.X[nAnnotationCount] = xy.Item1;
                    Pesgo1.PeAnnotation.Graph.Y[nAnnotationCount] = xy.Item2;
                    Pesgo1.PeAnnotation.Graph.Type[nAnnotationCount] = 6;
                    Pesgo1.PeAnnotation.Graph.Bold[nAnnotationCount] = mPlotDataFont.FontValue.Bold;
                    Pesgo1.PeAnnotation.Graph.Text[nAnnotationCount] = xy.Item3;
                    Pesgo1.PeAnnotation.Graph.InFront[nAnnotationCount] = (AnnotationInFront)2;
                    Pesgo1.PeAnnotation.Graph.Font[nAnnotationCount] = mPlotDataFont.FontValue.Name;
                    Pesgo1.PeAnnotation.Graph.FontSize[nAnnotationCount] = 0.8f;
                    Pesgo1.PeAnnotation.Graph.Color[nAnnotationCount] = mPointAnnotationColor; 
                    nAnnotationCount++;
                }
            }
            // Records the index of the slot just after the demand markers. Pesgo1_MouseMove writes
            // its hover label into this slot.
            m_nGraphAnnotations = nAnnotationCount;

            // Creates that spare slot at the origin with empty text, so it is invisible until the
            // mouse hovers over a point.
            Pesgo1.PeAnnotation.Graph.X[nAnnotationCount] = 0;
            Pesgo1.PeAnnotation.Graph.Y[nAnnotationCount] = 0;
            Pesgo1.PeAnnotation.Graph.Bold[nAnnotationCount] = mPlotDataFont.FontValue.Bold;
            Pesgo1.PeAnnotation.Graph.Text[nAnnotationCount] = "";
            Pesgo1.PeAnnotation.Graph.InFront[nAnnotationCount] = (AnnotationInFront)2;
            Pesgo1.PeAnnotation.Graph.Font[nAnnotationCount] = mPlotDataFont.FontValue.Name;
            Pesgo1.PeAnnotation.Graph.FontSize[nAnnotationCount] = 0.8f;
            Pesgo1.PeAnnotation.Graph.Color[nAnnotationCount] = mPointAnnotationColor; 
            Pesgo1.PeAnnotation.Graph.Type[nAnnotationCount] = 37;
            Pesgo1.PeAnnotation.Graph.Axis[nAnnotationCount] = 0;

            // Renders at 600 DPI with Direct2D, then forces a redraw.
            Pesgo1.PeFunction.Image.DpiX = 600;
            Pesgo1.PeFunction.Image.DpiY = 600;
            Pesgo1.PeConfigure.RenderEngine = RenderEngine.Direct2D;
            Pesgo1.PeFunction.ReinitializeResetImage();
            Pesgo1.Invalidate();
            // The parent must be a TabItem, because the cast on the next line remeasures it so the
            // tab picks up the new chart size.
            Pesgo1.UpdateLayout();
            ((System.Windows.Controls.TabItem)Parent).InvalidateMeasure();
            return;
        }

        /// <summary>
        /// When fly-by labels are enabled, hovering over a curve point or demand marker writes its
        /// coordinates into the spare annotation slot. Leaving a hot spot clears the label again.
        /// </summary>
        public override void Pesgo1_MouseMove(object sender, MouseEventArgs e)
        {
            if (this.FlyByLabels == false)
            {
                return;
            }
            Pesgo1.PeFunction.GetHotSpot();
            var hotSpot = Pesgo1.PeFunction.GetHotSpotData();
            // For curve points, Data1 is the subset and Data2 the point index. For graph
            // annotations, Data1 is the annotation index and Data2 is checked against the subset
            // count. Out-of-range values return without a change.
            if (hotSpot.Type == HotSpotType.GraphCurvePoint || hotSpot.Type == HotSpotType.GraphPointData)
            {
                m_bHaveAnnotation = false;
                if (hotSpot.Type == HotSpotType.GraphCurvePoint)
                {
                    if (hotSpot.Data1 >= m_nSubGraphs)
                        return;
                    if (hotSpot.Data2 >= (m_bMaxMinPlot ? m_nPointCount * 2 : m_nPointCount))
                        return;
                }
                else
                {
                    if (hotSpot.Data2 >= m_nSubGraphs)
                        return;
                    if (m_PointAnnotations == null || hotSpot.Data1 >= m_PointAnnotations.Count())
                        return;
                }

                float xValue, yValue;
                // Strain and phi stay null unless the diagram carries them for the hovered index.
                // Phi is also shown only under ACI strength reduction.
                double? strain = null;
                double? phi = null;
                if (hotSpot.Type == HotSpotType.GraphCurvePoint)
                {
                    yValue = (float)m_pDataArray[hotSpot.Data1][hotSpot.Data2];
                    xValue = (float)m_pXArray[hotSpot.Data2];
                    var iDiagram = mDiagram;
                    // The curve point index is used straight into the diagram's Strains list, so
                    // the strains have to be in the same order as the plotted points.
                    if (iDiagram?.Strains != null && hotSpot.Data2 < iDiagram.Strains.Count)
                        strain = iDiagram.Strains[hotSpot.Data2];
                    if (iDiagram?.Phi != null && hotSpot.Data2 < iDiagram.Phi.Count && Controller.Project.Criteria.StrengthReduction == StrengthReduction.ACI)
                        phi = iDiagram.Phi[hotSpot.Data2];
                }
                else
                {
                    var point = m_PointAnnotations[hotSpot.Data1];
                    xValue = (float)point.Item1;
                    yValue = (float)point.Item2;
                }
                // Points at or beyond BIG in either coordinate get no label.
                if (Math.Abs(yValue) >= BIG || Math.Abs(xValue) >= BIG)
                {
                    return;
                }
                // The values are already in display units, so they are formatted unitless, with
                // the unit label added after. The result reads as "x @ y", followed by εs to 5
                // decimals and ϕ to 2 decimals when those are present.
                var yWithUnits = Unit.show(ETUnit.UNITLESS_UNIT, yValue, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.NO_UNIT) + Unit.showUnit(this.YUnit);
                var xWithUnits = Unit.show(ETUnit.UNITLESS_UNIT, xValue, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.NO_UNIT) + Unit.showUnit(this.XUnit);
                var buf = "  " + xWithUnits + " @ " + yWithUnits;
                AppendOptional(ref buf, "εs", strain, ETUnit.UNITLESS_UNIT, 5);
                AppendOptional(ref buf, "ϕ", phi, ETUnit.UNITLESS_UNIT, 2);

                m_AnnotationXvalue = xValue;
                m_AnnotationYvalue = yValue;
                Pesgo1.PeAnnotation.Graph.X[m_nGraphAnnotations] = xValue;
                Pesgo1.PeAnnotation.Graph.Y[m_nGraphAnnotations] = yValue;
                // The label is attached to the hovered item's axis. Curve points give that axis in
                // Data1, and demand markers in Data2.
                if (hotSpot.Type == HotSpotType.GraphCurvePoint)
                {
                    Pesgo1.PeAnnotation.Graph.Axis[m_nGraphAnnotations] = hotSpot.Data1;
                }
                else
                {
                    Pesgo1.PeAnnotation.Graph.Axis[m_nGraphAnnotations] = hotSpot.Data2;
                }
                Pesgo1.PeAnnotation.Graph.Text[m_nGraphAnnotations] = buf;
                m_bHaveAnnotation = true;
                Pesgo1.Invalidate();
            }
            else if (m_bHaveAnnotation)
            {
                // Leaving a hot spot blanks the label slot and rebuilds the image, so the old
                // label does not stay on screen.
                Pesgo1.PeAnnotation.Graph.Text[m_nGraphAnnotations] = "";
                Pesgo1.PeFunction.ReinitializeResetImage();
                Pesgo1.Invalidate();
                m_bHaveAnnotation = false;
            }
        }

        /// <summary>
        /// Appends " label = value" to buf at a fixed number of decimals. Nothing is added when the
        /// value is null.
        /// </summary>
        static void AppendOptional(ref string buf, string label, double? value, ETUnit unit, int decimals)
        {
            if (value.HasValue)
            {
                var str = Unit.show(unit, value.Value, ETUnitFormat.FIXED_UNIT, decimals, ETShowUnit.NO_UNIT);
                buf = buf + " " + label + " = " + str;
            }
        }
    }
}
