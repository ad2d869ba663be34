/*
 * Shows a coordinate tooltip on an interaction plot as the mouse moves. Each move hit-tests the
 * cursor against the chart. Over a data point or a point annotation, it reads the X/Y pair,
 * formats it with the axis units and writes it into the one graph annotation slot at
 * m_nGraphAnnotations. Anywhere else, it blanks that slot once. State inherited from PlotBase
 * drives the lookup: the data and X arrays, the subset and point counts, the point annotation list
 * and the m_bHaveAnnotation flag.
 */
using System;
using System.Linq;
using System.Windows.Input;
using Gigasoft.ProEssentials.Enums;
using IXRARIX.ConcreteSection;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Interfaces;
using IXRARIX.UI.Graphics.Plotting;
using Gigasoft.ProEssentials.Structs;

namespace IXRARIX.ConcreteSection.Controls
{
    public abstract class InteractionPlot : PlotBase
    {
        private ETUnit xAxisUnits;
        private ETUnit yAxisUnits;

        public InteractionPlot() : base()
        {
        }

        public override void Pesgo1_MouseMove(object sender, MouseEventArgs e)
        {
            // The last recorded mouse position is truncated to whole pixels for the hit test.
            System.Windows.Point p = Pesgo1.PeUserInterface.Cursor.LastMouseMove;
            int mx = (int)p.X, my = (int)p.Y;

            Pesgo1.PeFunction.GetHotSpot(mx, my);
            HotSpotData hotspot = Pesgo1.PeFunction.GetHotSpotData();
            if (hotspot.Type != HotSpotType.DataPoint && hotspot.Type != HotSpotType.Annotation)
            {
                // The flag stops the chart from being cleared and redrawn on every move over empty
                // space, so only the first move after a tooltip blanks it.
                if (m_bHaveAnnotation)
                {
                    Pesgo1.PeAnnotation.Graph.Text[m_nGraphAnnotations] = "";
                    Pesgo1.PeFunction.ReinitializeResetImage();
                    Pesgo1.Invalidate();
                    m_bHaveAnnotation = false;
                }
                return;
            }

            m_bHaveAnnotation = false;

            float xtmp, ytmp;
            if (hotspot.Type == HotSpotType.DataPoint)
            {
                // For data points, Data1 is the subset and Data2 the point index. A max/min plot
                // stores two values per point, so with 10 points the valid indices run up to 19.
                Debugging.AssertCondition(hotspot.Data1 < m_nSubGraphs, "Subset index out of range");
                if (hotspot.Data1 >= m_nSubGraphs) return;
                Debugging.AssertCondition(hotspot.Data2 < (m_bMaxMinPlot ? 2 * m_nPointCount : m_nPointCount), "Point index out of range");
                if (hotspot.Data2 >= (m_bMaxMinPlot ? 2 * m_nPointCount : m_nPointCount)) return;

                ytmp = (float)m_pDataArray[hotspot.Data1][hotspot.Data2];
                xtmp = (float)m_pXArray[hotspot.Data2];
            }
            else
            {
                // For annotations the roles swap: Data2 is the subset and Data1 indexes
                // m_PointAnnotations, whose tuples hold X then Y.
                Debugging.AssertCondition(hotspot.Data2 < m_nSubGraphs, "Subset index out of range");
                if (hotspot.Data2 >= m_nSubGraphs) return;
                if (m_PointAnnotations == null) return;
                if (hotspot.Data1 >= m_PointAnnotations.Count()) return;

                ytmp = (float)m_PointAnnotations[hotspot.Data1].Item2;
                xtmp = (float)m_PointAnnotations[hotspot.Data1].Item1;
            }

            // Values at or beyond PlotBase.BIG give no tooltip.
            Debugging.AssertCondition(Math.Abs(ytmp) < PlotBase.BIG, "Y value out of range");
            if (Math.Abs(ytmp) >= PlotBase.BIG) return;
            Debugging.AssertCondition(Math.Abs(xtmp) < PlotBase.BIG, "X value out of range");
            if (Math.Abs(xtmp) >= PlotBase.BIG) return;

            // Each number is formatted without a unit, and its own axis unit label is appended.
            string yVal =
                    Unit.show(ETUnit.UNITLESS_UNIT, ytmp, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.NO_UNIT) +
                    Unit.showUnit(yAxisUnits);
            string xVal =
                    Unit.show(ETUnit.UNITLESS_UNIT, xtmp, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.NO_UNIT) +
                    Unit.showUnit(xAxisUnits);
            string annotation = string.Format("X: {0}    Y: {1}", xVal, yVal);

            m_AnnotationXvalue = xtmp;
            Pesgo1.PeAnnotation.Graph.X[m_nGraphAnnotations] = xtmp;
            m_AnnotationYvalue = ytmp;
            // The annotation's Axis takes the subset index, from Data1 or Data2 depending on the
            // hotspot type.
            if (hotspot.Type == HotSpotType.DataPoint)
                Pesgo1.PeAnnotation.Graph.Axis[m_nGraphAnnotations] = hotspot.Data1;
            else
                Pesgo1.PeAnnotation.Graph.Axis[m_nGraphAnnotations] = hotspot.Data2;
            Pesgo1.PeAnnotation.Graph.Y[m_nGraphAnnotations] = ytmp;
            Pesgo1.PeAnnotation.Graph.Text[m_nGraphAnnotations] = annotation;
            m_bHaveAnnotation = true;
            Pesgo1.Invalidate();
        }
    }
}
