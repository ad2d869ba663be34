/*
 * Collects DXF export options in a modal WPF window and exposes them to the caller through
 * read-only properties. The caller constructs the dialog, calls SetInitialCounts to store the item
 * counts and fill the controls, then calls CollectInput and reads the properties after the window
 * closes. SetInitialCounts and the selected-only checkbox handler both go through UpdateControls,
 * which reads the stored total and selected counts to label and enable each export choice. The OK
 * handler parses and stores the coordinate multiplier that UnitFactor later combines with the
 * chosen unit.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Shapes;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Units;

namespace IXRARIX.ConcreteSection.Dialogs
{
   /// <summary>
   /// Interaction logic for ExportDXF.xaml
   /// </summary>
   public partial class ExportDXF : Window, IDXFExportControl
   {
      #region Data Definitions

      // Data Fields
      private int mPointSupportCount;     //  Stored count of rebar
      private int mVertexCount;           //  Stored count of vertices
      private int mAreaCount;             //  Stored count of areas

      private int mRebarCount;            //  Stored count of rebar
      private int mSelRebarCount;         //  Stored count of selected rebar
      private int mSelVertexCount;        //  Stored count of selected vertices
      private int mSelAreaCount;          //  Stored count of selected areas

      private double mMultiplyBy;

      /// <summary>
      /// A null callback is replaced below with one that does nothing, so this field can be invoked
      /// without a null check.
      /// </summary>
      private Action<bool> mBroadcastBusy;

      #endregion

      #region Constructors

      /// <summary>
      ///   Constructor
      /// </summary>
      public ExportDXF( System.Windows.Window owner, Action<bool> broadcastBusy )
      {
         mMultiplyBy = 1.0;

         mPointSupportCount = 0;
         mVertexCount = 0;
         mAreaCount = 0;

         Owner = owner;

         mBroadcastBusy = broadcastBusy;
         if ( mBroadcastBusy == null )
         {
            mBroadcastBusy = new Action<bool>( x => { } );
         }

         DataContext = this;

         InitializeComponent();
      }
      #endregion

      #region Object Creator Methods

      //   Store the item counts and initialize the controls
      public void SetInitialCounts(int loadPoints, int rebars, int vertices, int beams, int linrSupports, int areas,
                                   int selLoadPoints, int selRebars, int selVertices, int selBeams, int seLineSupports, int selAreas)
      {
         mPointSupportCount = rebars;
         mVertexCount = vertices;
         mAreaCount = areas;

            // New Rebars
         mRebarCount = rebars;
         mSelRebarCount = selRebars;
         mSelVertexCount = selVertices;
         mSelAreaCount = selAreas;
         // Selected-only mode is the default whenever anything is selected: for example, 0 rebars,
         // 2 vertices and 0 areas give 2 > 0, so the labels show selected counts.
         bool success = (mSelRebarCount + mSelVertexCount + mSelAreaCount > 0);
         UpdateControls(success);
         // This runs after UpdateControls, so the checkbox state is set to match the mode the
         // labels were just built for. With nothing selected, the box is unchecked and locked,
         // which leaves only the all-items mode.
         mSelectedOnlyCheckBox.IsChecked = true;
         if (!success)
            {
            mSelectedOnlyCheckBox.IsChecked = false;
            mSelectedOnlyCheckBox.IsEnabled = false;
            }
         // End New Rebars

         //  Initialize things
         mMultiplyTextBox.Text = "1";
         // The unit list must be filled and given a selection here, because UnitFactor reads
         // SelectedItem and does not check it for null.
         foreach (string units in Unit.unitOptionNames(ETUnit.LENGTH_SMALL_UNIT))
            mUnitsCombo.Items.Add(units);
         string stdName = Unit.showUnit(ETUnit.LENGTH_SMALL_UNIT);
         int index = mUnitsCombo.Items.IndexOf(stdName);
         // The current display unit is preselected when it is in the list; otherwise the first
         // entry is used.
         if (index >= 0)
            mUnitsCombo.SelectedIndex = index;
         else
            mUnitsCombo.SelectedIndex = 0;
      }

      //   Update the controls
      private void UpdateControls(bool useSelected)
      {
         //  Rebars
         mReinforcingCheckBox.Content = String.Format("{0} Reinforcments as Points?", (useSelected ? mSelRebarCount : mRebarCount));
         // Switching modes overwrites any layer name the user typed with "0".
         mReinforcingLayerName.Text = "0";
         if ((useSelected ? mSelRebarCount : mRebarCount) < 1)
         {
            mReinforcingCheckBox.IsEnabled = false;
            mReinforcingLayerName.IsEnabled = false;
         }
         else
         {
            mReinforcingCheckBox.IsChecked = true;
            mReinforcingCheckBox.IsEnabled = true;
            mReinforcingLayerName.IsEnabled = true;
         }

         //  Vertices
         mVerticesCheckBox.Content = String.Format("{0} Vertices as Points?", (useSelected ? mSelVertexCount : mVertexCount));
         mVerticesLayerName.Text = "0";
         if ((useSelected ? mSelVertexCount : mVertexCount) < 1)
         {
            mVerticesCheckBox.IsEnabled = false;
            mVerticesLayerName.IsEnabled = false;
         }
         else
         {
            mVerticesCheckBox.IsChecked = true;
            mVerticesCheckBox.IsEnabled = true;
            mVerticesLayerName.IsEnabled = true;
         }

         //  Areas
         mAreasCheckBox.Content = String.Format("{0} Boundaries as Polylines?", (useSelected ? mSelAreaCount : mAreaCount));
         mAreasLayerName.Text = "0";
         if ((useSelected ? mSelAreaCount : mAreaCount) < 1)
         {
            mAreasCheckBox.IsEnabled = false;
            mAreasLayerName.IsEnabled = false;
         }
         else
         {
            mAreasCheckBox.IsChecked = true;
            mAreasCheckBox.IsEnabled = true;
            mAreasLayerName.IsEnabled = true;
         }
      }

      /// <summary>
      ///  Collect input from user
      /// </summary>
      /// <returns>True if action performed</returns>
      public bool CollectInput()
      {
         // ShowDialog returns a nullable bool, and only the OK handler sets it to true. Cancel or
         // closing the window yields false.
         return ShowDialog() == true;
      }

      #endregion

      #region Properties

      //  Export only selected items
      public bool UseSelectedItems
      {
         get { return mSelectedOnlyCheckBox.IsChecked.Value; }
      }

      //  Export Reinforcing?
      public bool ExportReinforcement
      {
         get { return mReinforcingCheckBox.IsChecked.Value; }
      }

      //  Export Point Supports?
      public bool ExportPointSupports
      {
         // Point supports, beams and line supports are never exported from this dialog: their
         // flags are constant false and their layers constant "0", although SetInitialCounts
         // receives counts for them.
         get { return false; }
      }

      //  Export Vertices?
      public bool ExportVertices
      {
         get { return mVerticesCheckBox.IsChecked.Value; }
      }

      //  Export Beams?
      public bool ExportBeams
      {
         get { return false; }
      }

      //  Export Line Supports?
      public bool ExportLineSupports
      {
         get { return false; }
      }

      //  Export Areas?
      public bool ExportAreas
      {
         get { return mAreasCheckBox.IsChecked.Value; }
      }

      //  Load Point Layer Name
      public string LoadPointLayer
      {
         // Returns the reinforcement layer name. A cleared text box falls back to layer "0".
         get { return (mReinforcingLayerName.Text.Length > 0 ? mReinforcingLayerName.Text : "0"); }
      }

      //  Point Supports Layer Name
      public string PointSupporsLayer
      {
         get { return "0"; }
      }

      //  Vertices Layer Name
      public string VertexLayer
      {
         get { return (mVerticesLayerName.Text.Length > 0 ? mVerticesLayerName.Text : "0"); }
      }

      //  Beam Layer Name
      public string BeamLayer
      {
         get { return "0"; }
      }

      //  Line Support Layer Name
      public string LineSUpportLayer
      {
         get { return "0"; }
      }

      //  Area Layer Name
      public string AreaLayer
      {
         get { return (mAreasLayerName.Text.Length > 0 ? mAreasLayerName.Text : "0"); }
      }

      //   Export Units factor from current selection
      //   unitFactor method is really just reversed so we need to flip it back
      public double UnitFactor
      {
         // Returns the reciprocal of the multiplier times the unit's factor. For example, a factor
         // of 10 and a multiplier of 2 give Math.Pow(20, -1) = 0.05. The multiplier is 1.0 until
         // OK accepts a typed value.
         get
         {
            string units = mUnitsCombo.SelectedItem.ToString();
            double factor = Unit.unitFactor(ETUnit.LENGTH_SMALL_UNIT, units);
            return Math.Pow(mMultiplyBy * factor, -1);
         }
      }

      public bool SwapYandZ
      {
         get { return mSwapYandZCheckbox.IsChecked.Value; }
      }

      #endregion

      #region Event Handlers

      private void OKButton_Click( object sender, RoutedEventArgs e )
      {
         // On a parse failure a message is shown and the dialog stays open. The text is parsed
         // with the current culture.
         if (!Double.TryParse(mMultiplyTextBox.Text, out mMultiplyBy)) 
         {
            MessageBox.Show("Please enter a valid value in the Multiply DXF File Coordinates By box.");
            return;
         }
         // Zero or a negative value is rejected, which keeps the reciprocal in UnitFactor finite
         // and the coordinates from being mirrored.
         if (mMultiplyBy <= 0.0) 
         {
            MessageBox.Show("Please enter a positive value in the Multiply DXF File Coordinates By box.");
            return;
         }
         DialogResult = true;
         Close();
      }

      private void CancelButton_Click( object sender, RoutedEventArgs e )
      {
         // Makes CollectInput return false.
         DialogResult = false;
         Close();
      }
      private void mSelectedOnlyCheckBox_Click( object sender, RoutedEventArgs e )
      {
         // Rebuilds the labels and enabled states for the newly chosen mode.
         UpdateControls(mSelectedOnlyCheckBox.IsChecked.Value);
      }

      #endregion
   }
}
