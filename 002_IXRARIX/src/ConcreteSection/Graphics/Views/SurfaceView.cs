/*
 * Draws the project's interaction surface as a 3D plot, with factored load demands optionally
 * overlaid as labelled points. OnChange marks the view dirty on project, data, unit or analysis
 * changes and rebuilds it, but only when the view is visible and enabled and a project and text
 * report are open. Setting PlotDemands rebuilds at once. Work and GetImage both take the first
 * diagram of the Surface type and pass it to SetupGraph, which scales the moment and force arrays
 * into display units before calling CreatePlot.
 */
using Gigasoft.ProEssentials;

using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;

using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Analysis;
using IXRARIX.ConcreteSection.Data.Results;
using static IXRARIX.ConcreteSection.Management.CS;

using IXRARIX.Data.Preferences;

using IXRARIX.UI.Graphics.Plotting;

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;

using Global = IXRARIX.ConcreteSection.Properties.Settings;

namespace IXRARIX.ConcreteSection.Graphics.Views
{
	public class
		 SurfaceView
		: Plot3DBase
		, ICSPlot
	{
		private FontPreference mTitleFont;
		private FontPreference mPlotDataFont;

		/// <summary>
		/// Set by the constructor and by OnChange. OnChange rebuilds whenever this is true,
		/// including on Window changes.
		/// </summary>
		public bool mDirty;

		DiagramType mType;

		#region Property

		bool mPlotDemands;
		public bool PlotDemands
		{
			get
			{
				return mPlotDemands;
			}
			set
			{
				mPlotDemands = value;
				// Rebuilding here makes demand points appear or vanish without waiting for a
				// change notification.
				Work();
			}
		}

		#endregion Property

		public SurfaceView()
			: base()
		{
			mType = DiagramType.Surface;

			mTitleFont = Preferences.PlotTitleFont;
			mPlotDataFont = Preferences.PlotDataFont;

			mDirty =  true;
		}

		#region Implement Abstract

		public override void PrintPreview( bool justPrint = false )
		{
			PrintPreview( new Action<UserControl, bool>(
							( (MainWindow)Application.Current.MainWindow ).TabbedWindowFrame.SwitchToPrintPreview ),
						 justPrint );
		}

		#endregion Implement Abstract

		#region Interface ICSPlot

		public void OnChange( Change change, bool isVisible )
		{
			Debugging.CheckCondition( change != null );

			// Hidden or disabled views skip the rebuild entirely.
			if( isVisible == false || !IsEnabled )
				return;

			if( !Controller.IsProjectOpen || Controller.ActiveTextReport == null )
				return;

			switch( change.Type )
			{
			case ChangeType.Project:
			case ChangeType.Data:
			case ChangeType.Units:
			case ChangeType.AnalysisDone:
				mDirty = true;
				break;
			// Window changes don't set the flag, but they still rebuild if the view is already
			// dirty.
			case ChangeType.Window:
				break;
			default:
				return;
			}

			if( mDirty == true )
				Work();
		}

		#endregion Interface

		void Work()
		{
			if( Controller.Project.InteractionDiagrams != null )
			{
				// If no diagram has the Surface type, nothing is drawn and the inspector is not
				// refreshed.
				IDiagram diagram = Controller.Project.InteractionDiagrams
					.FirstOrDefault( id => id.Type == mType );
				if( diagram != null )
				{
					SetupGraph( diagram );
					( (MainWindow)Application.Current.MainWindow ).ProjectManager.InteractionGraphInspector.Refresh();
				}
			}
		}

		#region Graph Actions

		public void SetupGraph( object _diagram, string fileName = null, int width = 0
						 , int height = 0 )
		{
			if( _diagram == null )
				return;

			InteractionSurface diagram = _diagram as InteractionSurface;
			if( diagram == null )
				return;

			// Only the first two of the five slots are filled and passed on.
			String[] grafLabel = new String[ 5 ];

			grafLabel[ 1 ] = "||";
			grafLabel[ 0 ] = "|Interaction Surface|";

			// The arrays are sized from MX, so P and MY must have no more elements than MX, or the
			// loops below index past the end.
			int numPts = diagram.MX.Count();
			var dataX = diagram.MX;
			var dataY = diagram.P;
			var dataZ = diagram.MY;

			ETUnit xUnit = ETUnit.MOMENT_UNIT,
					yUnit = ETUnit.FORCE_UNIT,
					zUnit = ETUnit.MOMENT_UNIT;

			String xText = "ϕMnx (" + Unit.showUnit( xUnit ) + ")",
					yText = "ϕPn (" + Unit.showUnit( yUnit ) + ")",
					zText = "ϕMny (" + Unit.showUnit( zUnit ) + ")";

			double[] xData = new double[ numPts ];
			int iA = 0;
			foreach( double _x in dataX )
			{
				// Each stored value is multiplied by the unit's factor, so a moment of 150 with a
				// factor of 0.5 plots as 75.
				xData[ iA ] = Unit.unitFactor( xUnit ) * _x;
				++iA;
			}

			var yData = new double[ numPts ];
			iA = 0;
			foreach( double _y in dataY )
			{
				yData[ iA ] = Unit.unitFactor( yUnit ) * _y;
				++iA;
			}

			var zData = new double[ numPts ];
			iA = 0;
			foreach( double _z in dataZ )
			{
				zData[ iA ] = Unit.unitFactor( zUnit ) * _z;
				++iA;
			}

			List<Tuple<double, double, double, string>> demands =
				new List<Tuple<double, double, double, string>>();
			if( PlotDemands )
			{
				// Demands use the same axis mapping and factors as the surface, so they line up
				// with it.
				foreach( var d in Controller.Project.LoadManager.FactoredLoads )
				{
					Tuple<double, double, double, string> demand =
						new Tuple<double, double, double, string>( Unit.unitFactor( xUnit ) * d.MX,
														Unit.unitFactor( yUnit ) * d.P,
														Unit.unitFactor( zUnit ) * d.MY,
														d.EffectiveEquation);
					demands.Add( demand );
				}
				// With no factored loads, a single origin point labelled "No Applied Loads" keeps
				// the demand set non-empty.
				if( !Controller.Project.LoadManager.FactoredLoads.Any() )
				{
					demands.Add( Tuple.Create<double, double, double, string>( 0, 0, 0,
																		"No Applied Loads" ) );
				}
			}

			// xPoints and yPoints take SliceCount and PointsPerSlice, so the flat arrays are read
			// as a grid of that shape.
			CreatePlot( label1: grafLabel[ 0 ], label2: grafLabel[ 1 ], label3: xText,
						 label4: yText, label5: zText,
						 yPoints: diagram.PointsPerSlice, xPoints: diagram.SliceCount,
						 xData: xData, yData: yData, zData: zData, data: demands.ToArray(),
						 color: System.Windows.Media.Colors.Blue,
						 titleFont: mTitleFont, plotDataFont: mPlotDataFont );

			Annotations = true;
		}

		#endregion Graph Actions

		#region Overloads

		public override BitmapSource GetImage()
		{
			// Returns null when there are no diagrams or none of the Surface type.
			if( Controller.Project.InteractionDiagrams == null )
				return null;

			IDiagram diagram = Controller.Project.InteractionDiagrams
				.FirstOrDefault( id => id.Type == mType );
			if( diagram != null )
			{
				SetupGraph( diagram );
				// The plot is rendered at 1024 by 1024 to the clipboard and read back. The
				// clipboard is then cleared, discarding whatever it held before.
				Pe3do1.PeFunction.Image.BitmapToClipboard( 1024, 1024 );
				BitmapSource b = System.Windows.Clipboard.GetImage();
				System.Windows.Clipboard.Clear();
				return b;
			}
			return null;
		}
		#endregion Overloads
	}
}
