/*
 * Draws the results of one result case at a time: a concrete contour in one child layer and one
 * visual per reinforcement in another, each shown while the result filter's ShowConcrete or
 * ShowReinforcement is on. Static factories set in the constructor reuse a single concrete visual
 * and one reinforcement visual per reinforcement name, and SetResultCaseLayer rebinds those shared
 * visuals to the new case's results. Filter changes come through visiblePropertyChanged, which
 * refreshes legend visibility or recomputes bar bounds and colour bands. When a colour bar raises
 * a new gradient brush, the visuals get texture values scaled to that bar's range.
 */
using IXRARIX.Core.Engineering.Results;
using IXRARIX.Core.Utility;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Filters;
using IXRARIX.ConcreteSection.Graphics.Objects.DataVisuals.Results;
using IXRARIX.ConcreteSection.Management;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.UI.Controls;
using IXRARIX.UI.Graphics;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Media;
using System.Windows;

namespace IXRARIX.ConcreteSection.Graphics.Layers.Results
{
	public class ResultLayers : GraphicObjectLayer
	{
		/// <summary>
		/// Concrete legend, taken from the verticalBar argument; its RangeStart and RangeEnd also
		/// scale the concrete texture values.
		/// </summary>
		public VerticalColorContourBar mConcreteColorBar;
		/// <summary>
		/// Reinforcement legend, taken from the reinforcementBar argument; its range scales the
		/// reinforcement texture values.
		/// </summary>
		public ColorContourBar mReinforcementColorBar;
		/// <summary>
		/// Delegates that the constructor subscribes to the two bars' brush-changed events.
		/// </summary>
		private LinearGradientBrushChangedEventHandler mConcreteBrushHandler;
		private LinearGradientBrushChangedEventHandler mReinforcementBrushHandler;
		private readonly GraphicObjectLayer mConcreteResultLayer;
		private readonly GraphicObjectLayer mReinforcementResultLayer;
		/// <summary>
		/// Result case currently drawn. It is null until SetResultCaseLayer receives a case and
		/// again after ClearLayers, and while it is null the diagram updates do nothing.
		/// </summary>
		private ResultCase mResultCase;
		/// <summary>
		/// The one concrete visual shared by every result case, created by the first factory call.
		/// </summary>
		private ConcreteResultVisual mConcreteResultVisual;
		/// <summary>
		/// Reinforcement visuals keyed by reinforcement Name, so results for the same name in
		/// different cases share one visual, as would two reinforcements with the same name.
		/// </summary>
		private Dictionary<string, ReinforcementResultVisual> mReinforcementResultVisuals;

		/// <summary>
		/// The concrete contour is keyed by the vertical bar and the reinforcement results by the
		/// reinforcement bar; results make their visuals in this layer's groups when first drawn.
		/// </summary>
		public ResultLayers(ColorContourBar horizontalBar, VerticalColorContourBar verticalBar, VerticalColorContourBar sideBar, ColorContourBar reinforcementBar)
			: base("Results", null, ResultFilter.Filter)
		{
			mConcreteColorBar = verticalBar;
			mReinforcementColorBar = reinforcementBar;
			mConcreteBrushHandler = ConcreteRangeSliderChanged;
			mReinforcementBrushHandler = ReinforcementRangeSliderChanged;
			mConcreteColorBar.VerticalLinearGradientBrushChanged += mConcreteBrushHandler;
			mReinforcementColorBar.LinearGradientBrushChanged += mReinforcementBrushHandler;
			// Each child layer's visibility is tied to the named ResultFilter flag.
			mConcreteResultLayer = new GraphicObjectLayer("Concrete Results", this, ResultFilter.Filter, nameof(ResultFilter.ShowConcrete));
			mReinforcementResultLayer = new GraphicObjectLayer("Reinforcement Results", this, ResultFilter.Filter, nameof(ResultFilter.ShowReinforcement));
			AddChildLayer(mConcreteResultLayer);
			AddChildLayer(mReinforcementResultLayer);
			mConcreteResultLayer.UpdateVisibility();
			mReinforcementResultLayer.UpdateVisibility();
			mReinforcementResultVisuals = new Dictionary<string, ReinforcementResultVisual>();
			// These factories are static, so the ResultLayers built last makes the visuals for
			// every new result.
			ReinforcementResult.GraphicsFactory = SetReinforcementResultVisual;
			ConcreteResult.GraphicsFactory = SetConcreteResultVisual;
		}
		protected override void visiblePropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			// A change of VisibleResultCase switches the drawn case; SetResultCaseLayer ignores
			// null and the case already drawn.
			if (e.PropertyName == "VisibleResultCase")
			{
				SetResultCaseLayer(IXRARIX.ConcreteSection.Filters.ResultFilter.Filter.VisibleResultCase);
				return;
			}
			else if (e.PropertyName == "ConcreteResultLegend")
			{
				// Legend toggles change only the bar's visibility, not brushes or bounds.
				UpdateConcreteLegends();
				return;
			}
			else if (e.PropertyName == "ReinforcementResultLegend")
			{
				UpdateReinforcementLegends();
				return;
			}
			else
			{
				// With a case drawn, every other property name goes to Filter_PropertyChanged and
				// the base handler is skipped; with none drawn, only the base handler runs.
				if (mResultCase != null)
				{
					Filter_PropertyChanged(sender, e);
					return;
				}
				base.visiblePropertyChanged(sender, e);
				return;
			}
		}

		private void UpdateConcreteLegends()
		{
			// Hidden rather than Collapsed, so the bar keeps its layout space; the legend flag
			// counts only while a concrete contour is needed.
			if (NeedsVerticalContourBar)
			{
				mConcreteColorBar.Visibility = (IXRARIX.ConcreteSection.Filters.ResultFilter.Filter.ConcreteResultLegend ? Visibility.Visible : Visibility.Hidden);
				return;
			}
			else
			{
				mConcreteColorBar.Visibility = Visibility.Hidden;
				return;
			}
		}

		private void UpdateReinforcementLegends()
		{
			// Same rule as the concrete legend, gated by NeedsHorizontalContourBar.
			if (NeedsHorizontalContourBar)
			{
				mReinforcementColorBar.Visibility = (IXRARIX.ConcreteSection.Filters.ResultFilter.Filter.ReinforcementResultLegend ? Visibility.Visible : Visibility.Hidden);
				return;
			}
			else
			{
				mReinforcementColorBar.Visibility = Visibility.Hidden;
				return;
			}
		}

		public void SetResultCaseLayer(ResultCase rc)
		{
			// Null and the already-drawn case are no-ops; ClearLayers resets mResultCase so the
			// same case can be drawn again.
			if (rc == null)
			{
				return;
			}
			if (mResultCase == rc)
			{
				return;
			}
			mResultCase = rc;
			// Visuals are shared across cases, so a result's visual may still be bound to the
			// previous case's result; only those visuals are rebound.
			foreach (Result result in mResultCase.Results)
			{
				ConcreteResultVisual concv = result.Visual as ConcreteResultVisual;
				if (concv != null && concv.DataObject != result)
				{
					concv.UpdateResult(result);
				}
				ReinforcementResultVisual rinfv = result.Visual as ReinforcementResultVisual;
				if (rinfv != null && rinfv.DataObject != result)
				{
					rinfv.UpdateResult(result);
				}
			}
			// The concrete visual is rebound without checking what it is currently bound to.
			if (mResultCase.ConcreteResult != null)
			{
				ConcreteResultVisual concv2 = mResultCase.ConcreteResult.Visual as ConcreteResultVisual;
				if (concv2 != null)
				{
					concv2.UpdateResult(mResultCase.ConcreteResult);
				}
			}
			UpdateAllLegendsAndDiagrams();
		}
		public void UpdateAllLegendsAndDiagrams()
		{
			if (mResultCase == null)
			{
				return;
			}
			UpdateReinforcementDiagrams();
			UpdateConcreteDiagrams();
		}
		/// <summary>
		/// Every call after the first returns the cached visual and ignores nr; SetResultCaseLayer
		/// does the rebinding to new results.
		/// </summary>
		private ConcreteResultVisual MakeConcreteResultVisual(ConcreteResult nr)
		{
			ConcreteResultVisual vis = null;
			if (mConcreteResultVisual != null)
			{
				vis = mConcreteResultVisual;
			}
			else
			{
				vis = new ConcreteResultVisual(nr, mConcreteResultLayer);
				mConcreteResultVisual = vis;
			}
			return vis;
		}
		private ReinforcementResultVisual MakeReinforcementResultVisual(ReinforcementResult nr)
		{
			ReinforcementResultVisual vis = null;
			// The first result for a name creates the visual in the reinforcement layer, and later
			// results with that name reuse it.
			if (mReinforcementResultVisuals.ContainsKey(nr.Reinforcement.Name))
			{
				vis = mReinforcementResultVisuals[nr.Reinforcement.Name];
			}
			else
			{
				vis = new ReinforcementResultVisual(nr, mReinforcementResultLayer);
				mReinforcementResultVisuals.Add(nr.Reinforcement.Name, vis);
			}
			return vis;
		}
		public void ClearLayers()
		{
			// Forgetting mResultCase afterwards stops all diagram updates until a case is set
			// again.
			RemoveAllVisuals();
			ClearVisuals();
			mResultCase = null;
		}
		public void ClearVisuals()
		{
			// Drops only the cached references, so the factories build fresh visuals for the next
			// results.
			mConcreteResultVisual = null;
			mReinforcementResultVisuals.Clear();

		}
		#region Control Visibility/Diagram Properties, Brush/Bounds Settings

		// Properties for determining which results you want to see
		public bool NeedsHorizontalContourBar
		{
			// Show the Reinforcement Result Foundlevel if we are showingReinforcement and we are showing at least one result
			get
			{
				// All three must hold: reinforcement shown, at least one reinforcement in the
				// project, and a result type other than None.
				if (!IXRARIX.ConcreteSection.Filters.ResultFilter.Filter.ShowReinforcement)
				{
					return false;
				}
				if (CS.Controller.Project.Reinforcement.Count() < 1)
				{
					return false;
				}
				if (IXRARIX.ConcreteSection.Filters.ResultFilter.Filter.ReinforcementResult == ResultFilter.ReinforcementResultType.None)
				{
					return false;
				}
				return true;
			}
		}
		public bool NeedsVerticalContourBar
		{
			// Show the Contour Plot if we are showing Concrete Contour 
			get
			{
				// Same three checks for concrete: concrete shown, at least one area, and a result
				// type other than None.
				if (!IXRARIX.ConcreteSection.Filters.ResultFilter.Filter.ShowConcrete)
				{
					return false;
				}
				if (CS.Controller.Project.Areas.Count() < 1)
				{
					return false;
				}
				if (IXRARIX.ConcreteSection.Filters.ResultFilter.Filter.ConcreteResult == ResultFilter.ConcreteResultType.None)
				{
					return false;
				}
				return true;
			}
		}

		// Responsible for filtering properties: i.e., changing brushes, bounds, and diagram types
		public void Filter_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			// we hear about the events that are filtered here.
			if (e.PropertyName == "ConcreteResult" || e.PropertyName == "ShowConcrete" || e.PropertyName == "ConcreteResultLegend" || e.PropertyName == "UseConcreteResultColorBands" || e.PropertyName == "ConcreteResultColorBands")
			{
				// When this is reached through visiblePropertyChanged, ConcreteResultLegend never
				// arrives here, because it is handled earlier.
				UpdateConcreteDiagrams();
			}
			if (e.PropertyName == "ReinforcementResult" || e.PropertyName == "ReinforcementResultDisplay" || e.PropertyName == "ShowReinforcement" || e.PropertyName == "ReinforcementResultExtremeLabels" || e.PropertyName == "ReinforcementResultLegend" || e.PropertyName == "UseReinforcementResultColorBands" || e.PropertyName == "ReinforcementResultColorBands")
			{
				// ReinforcementResultLegend likewise arrives only when this method is called
				// directly.
				UpdateReinforcementDiagrams();
			}
		}

		// Updates Concrete Diagrams
		private void UpdateConcreteDiagrams()
		{
			// Without a drawn case nothing changes, not even legend visibility.
			if (mResultCase == null)
			{
				return;
			}
			// Legend visibility is refreshed before the early returns, so it follows the filter
			// even with no areas or a None result type.
			UpdateConcreteLegends();
			if (CS.Controller.Project.Areas.Count() < 1)
			{
				return;
			}
			// The brush is cleared before the None check, so the null brush stays when the result
			// type is None.
			ResetConcreteResults();
			if (IXRARIX.ConcreteSection.Filters.ResultFilter.Filter.ConcreteResult == ResultFilter.ConcreteResultType.None)
			{
				return;
			}
			// Tell the bar which results
			string resultTitle = "";
			// The loop doesn't break, so if two keys map to the same type the last one becomes the
			// title; with no match the title stays empty.
			foreach (KeyValuePair<string, Enum> kvp in ResultFilter.mConcreteResultConverter)
			{
				if ((ResultFilter.ConcreteResultType)kvp.Value == ResultFilter.Filter.ConcreteResult)
				{
					resultTitle = kvp.Key;
				}
			}
			// Tell the bar the bounds
			ResultRange result = new ResultRange(0, Core.Units.ETUnit.UNITLESS_UNIT, "test");
			// The switch replaces the placeholder range only for Strain and Stress, taking min,
			// max and unit from the case's Extremes.
			switch (ResultFilter.Filter.ConcreteResult)
			{
				case ResultFilter.ConcreteResultType.Strain:
					result = mResultCase.Extremes.ConcreteStrain;
					break;
				case ResultFilter.ConcreteResultType.Stress:
					result = mResultCase.Extremes.ConcreteStress;
					break;
			}
			// With bands off, the bar gets 0 steps.
			if (ResultFilter.Filter.UseConcreteResultColorBands)
			{
				this.mConcreteColorBar.SetColorBandSteps(IXRARIX.ConcreteSection.Filters.ResultFilter.Filter.ConcreteResultColorBands);
			}
			else
			{
				this.mConcreteColorBar.SetColorBandSteps(0);
			}
			SetConcreteResultBounds(result.Min, result.Max, resultTitle, result.Unit);
		}

		// Updates Reinforcement Diagrams
		private void UpdateReinforcementDiagrams()
		{
			if (mResultCase == null)
			{
				return;
			}
			// Legend first, then the early returns, in the same order as the concrete update.
			UpdateReinforcementLegends();
			if (CS.Controller.Project.Reinforcement.Count() < 1)
			{
				return;
			}
			// The brushes are cleared before the None check, so they stay null when the type is
			// None.
			ResetReinforcementResults();
			if (IXRARIX.ConcreteSection.Filters.ResultFilter.Filter.ReinforcementResult == ResultFilter.ReinforcementResultType.None)
			{
				return;
			}
			// Tell the bar which results
			string resultTitle = "";
			foreach (KeyValuePair<string, Enum> kvp in ResultFilter.mReinforcementResultConverter)
			{
				if ((ResultFilter.ReinforcementResultType)kvp.Value == ResultFilter.Filter.ReinforcementResult)
				{
					resultTitle = kvp.Key;
				}
			}
			// Tell the bar the bounds
			ResultRange result = new ResultRange(0, Core.Units.ETUnit.MOMENT_UNIT, "test");
			// Each listed reinforcement type takes its own extreme range from the case; an
			// unlisted type keeps the placeholder range.
			switch (ResultFilter.Filter.ReinforcementResult)
			{
				case ResultFilter.ReinforcementResultType.Force:
					result = mResultCase.Extremes.ReinforcementForce;
					break;
				case ResultFilter.ReinforcementResultType.AverageStress:
					result = mResultCase.Extremes.ReinforcementAverageStress;
					break;
				case ResultFilter.ReinforcementResultType.MaximumStress:
					result = mResultCase.Extremes.ReinforcementMaxStress;
					break;
				case ResultFilter.ReinforcementResultType.MinimumStress:
					result = mResultCase.Extremes.ReinforcementMinStress;
					break;
				case ResultFilter.ReinforcementResultType.VariedStress:
					result = mResultCase.Extremes.ReinforcementStress;
					break;
				case ResultFilter.ReinforcementResultType.AverageStrain:
					result = mResultCase.Extremes.ReinforcementAverageStrain;
					break;
				case ResultFilter.ReinforcementResultType.MinimumStrain:
					result = mResultCase.Extremes.ReinforcementMinStrain;
					break;
				case ResultFilter.ReinforcementResultType.MaximumStrain:
					result = mResultCase.Extremes.ReinforcementMaxStrain;
					break;
				case ResultFilter.ReinforcementResultType.VariedStrain:
					result = mResultCase.Extremes.ReinforcementStrain;
					break;
			}
			if (ResultFilter.Filter.UseReinforcementResultColorBands)
			{
				this.mReinforcementColorBar.SetColorBandSteps(IXRARIX.ConcreteSection.Filters.ResultFilter.Filter.ReinforcementResultColorBands);
			}
			else
			{
				this.mReinforcementColorBar.SetColorBandSteps(0);
			}
			// The bounds go to the bar after the band count has been set.
			SetReinforcementResultBounds(result.Min, result.Max, resultTitle, result.Unit);
		}
		public void UpdateDiagrams()
		{
			if (mResultCase == null)
			{
				return;
			}
			// order here is important!
			UpdateReinforcementDiagrams();
			UpdateConcreteDiagrams();
		}

		private void ResetReinforcementResults()
		{
			// foreach casts every child, so the reinforcement layer must hold only
			// ReinforcementResultVisual objects or this throws InvalidCastException.
			foreach (ReinforcementResultVisual rrv in mReinforcementResultLayer.Children)
			{
				rrv.ReplaceNormalBrush(null);
			}
		}

		private void ResetConcreteResults()
		{
			if (mConcreteResultVisual != null)
			{
				mConcreteResultVisual.ReplaceNormalBrush(null);
			}
		}
		// For when the concrete rangeSlider is updated. passes along the double colour info
		public void ConcreteRangeSliderChanged(object sender, LinearGradientBrushChangedEventArgs e)
		{
			// Cloned so the visual receives its own brush instance rather than the object the bar
			// raised.
			Brush currGradBrush = e.NewGradientBrush.Clone();
			// Nothing is textured for None or before the concrete visual exists;
			// ConcreteTextureValues would throw on None.
			if (ResultFilter.Filter.ConcreteResult != ResultFilter.ConcreteResultType.None)
			{
				if (mConcreteResultVisual != null)
				{
					double[] textur = ConcreteTextureValues(mConcreteResultVisual);
					mConcreteResultVisual.SetTexture(textur, currGradBrush);
				}
			}
		}
		private double[] ConcreteTextureValues(ConcreteResultVisual vis)
		{
			ConcreteResult result = vis.Result;
			// Each stress-strain element supplies three points, so the array holds 3n values in
			// element order: with n = 2 it is [e0p0, e0p1, e0p2, e1p0, e1p1, e1p2].
			int n = result.StressStrain.Count;
			double[] textureVals;
			textureVals = new double[n * 3]; // here, noResults = 'n elements' * noVertices
			int i = 0;
			switch (ResultFilter.Filter.ConcreteResult)
			{
				case ResultFilter.ConcreteResultType.Strain:
					for (int k = 0; k < n; k++)
					{
						for (int j = 0; j < 3; j++)
						{
							textureVals[i] = result.StressStrain[k].Points[j].Strain;
							i++;
						}
					}
					break;

				case ResultFilter.ConcreteResultType.Stress:
					for (int k = 0; k < n; k++)
					{
						for (int j = 0; j < 3; j++)
						{
							textureVals[i] = result.StressStrain[k].Points[j].Stress;
							i++;
						}
					}
					break;
				default:
					// Reached for any type other than Strain or Stress, including None.
					throw new IXRARIXException("Add new ResultFilter.ConcreteResultType?");
			}
			// Values are mapped onto the bar's range: with RangeStart -10 and RangeEnd 30, a
			// strain of 10 becomes (10 + 10) / 40 = 0.5, and values outside the range fall below 0
			// or above 1.
			if (mConcreteColorBar.RangeEnd - mConcreteColorBar.RangeStart > 0) // if results do not all have same values (i.e., default value)
			{
				double[] vals = new double[n * 3];
				for (int j = 0; j < n * 3; j++)
				{
					vals[j] = (textureVals[j] - mConcreteColorBar.RangeStart) / (mConcreteColorBar.RangeEnd - mConcreteColorBar.RangeStart);
				}
				return vals;
			}
			else
			{
				// With a zero or negative range width, the raw values are returned as a copy
				// instead of being divided.
				return textureVals.ToArray();
			}
		}
		// Sets the Bounds for the Concrete bar
		private void SetConcreteResultBounds(double _wMin, double _wMax, string _resultName, Core.Units.ETUnit _units)
		{
			// Max equal to min still counts as results; only max below min hides the bar.
			if (_wMax - _wMin >= 0) // if results exist
			{
				// 0.05 is passed as SetData's last argument only when the unit is the stress unit,
				// and null otherwise.
				double? minTension = (_units == Core.Units.ETUnit.STRESS_UNIT) ? 0.05 : (double?)null;
				mConcreteColorBar.SetData(_wMin, _wMax, _resultName, _units, Colors.DarkGoldenrod, Colors.Yellow, Colors.Red, Colors.DarkRed, minTension);
			}
			else
			{
				// Results do not exist so hide the Bar
				mConcreteColorBar.Visibility = Visibility.Hidden;
			}
		}
		// For when the reinforcement rangeSlider is updated. passes along the double colour info
		public void ReinforcementRangeSliderChanged(object sender, LinearGradientBrushChangedEventArgs e)
		{
			// Cloned for the same reason as the concrete brush.
			Brush currGradBrush = e.NewGradientBrush.Clone();
			if (ResultFilter.Filter.ReinforcementResult != ResultFilter.ReinforcementResultType.None)
			{
				// Every child is cast, so the same rule as in ResetReinforcementResults applies.
				foreach (ReinforcementResultVisual visual in mReinforcementResultLayer.Children)
				{
					double[] textur = ReinforcementTextureValues(visual);
					visual.SetTexture(textur, currGradBrush);
				}
			}
		}
		private double[] ReinforcementTextureValues(ReinforcementResultVisual vis)
		{
			// The result is read from DataObject, which SetResultCaseLayer keeps bound to the
			// current case.
			ReinforcementResult result = (ReinforcementResult)vis.DataObject;
			double[] vals;
			// Single-value types repeat their value once per plate result, so AverageStress 12
			// with 4 plate results gives [12, 12, 12, 12]; the Varied types take the per-plate
			// arrays as they are.
			int n = result.PlateResults.Count;
			switch (ResultFilter.Filter.ReinforcementResult)
			{
				case ResultFilter.ReinforcementResultType.Force:
					vals = Enumerable.Repeat(result.AxialForce, n).ToArray();
					break;
				case ResultFilter.ReinforcementResultType.AverageStress:
					vals = Enumerable.Repeat(result.AverageStress, n).ToArray();
					break;
				case ResultFilter.ReinforcementResultType.MaximumStress:
					vals = Enumerable.Repeat(result.MaxStress, n).ToArray();
					break;
				case ResultFilter.ReinforcementResultType.MinimumStress:
					vals = Enumerable.Repeat(result.MinStress, n).ToArray();
					break;
				case ResultFilter.ReinforcementResultType.VariedStress:
					vals = result.Stresses.ToArray();
					break;
				case ResultFilter.ReinforcementResultType.AverageStrain:
					vals = Enumerable.Repeat(result.AverageStrain, n).ToArray();
					break;
				case ResultFilter.ReinforcementResultType.MaximumStrain:
					vals = Enumerable.Repeat(result.MaxStrain, n).ToArray();
					break;
				case ResultFilter.ReinforcementResultType.MinimumStrain:
					vals = Enumerable.Repeat(result.MinStrain, n).ToArray();
					break;
				case ResultFilter.ReinforcementResultType.VariedStrain:
					vals = result.Strains.ToArray();
					break;
				default:
					throw new IXRARIXException("Add new ResultFilter.ReinforcementResultType?");
			}
			// Scaled like the concrete values: with a range of 0 to 24, each 12 above becomes 0.5.
			if (mReinforcementColorBar.RangeEnd - mReinforcementColorBar.RangeStart > 0) // if results do not all have same values (i.e., default value)
			{
				double[] textureVals = new double[vals.Count()];
				for (int j = 0; j < vals.Count(); j++)
				{
					textureVals[j] = (vals[j] - mReinforcementColorBar.RangeStart) / (mReinforcementColorBar.RangeEnd - mReinforcementColorBar.RangeStart);
				}
				return textureVals;
			}
			else
			{
				// eh.. if we have all defaults, no need to take the longer route.
				return vals.ToArray();
			}
		}
		// Sets the Bounds for the reinforcement bar
		private void SetReinforcementResultBounds(double _wMin, double _wMax, string _resultName, Core.Units.ETUnit _units)
		{
			if (_wMax - _wMin >= 0) // if results exist
			{
				// Unlike the concrete bar, no last argument is passed here.
				mReinforcementColorBar.SetData(_wMin, _wMax, _resultName, _units, Colors.DarkBlue, Colors.Blue, Colors.Green, Colors.DarkGreen);
			}
			else
			{
				// Results do not exist so hide the bar
				mReinforcementColorBar.Visibility = Visibility.Hidden;
			}

		}
		#endregion
		/// <summary>
		/// Factory installed by the constructor; it builds or reuses the visual and attaches it to
		/// the result.
		/// </summary>
		private void SetReinforcementResultVisual(ReinforcementResult cr)
		{
			cr.SetVisual(MakeReinforcementResultVisual(cr));
		}
		/// <summary>
		/// Concrete counterpart; every concrete result gets the one shared visual.
		/// </summary>
		private void SetConcreteResultVisual(ConcreteResult mr)
		{
			mr.SetVisual(MakeConcreteResultVisual(mr));
		}
	}
}
