/*
 * Builds the DXF import window in code and answers IDXFImportControl from its controls.
 * SetInitialCounts lists one checked box per drawing layer and offers each shape type only when
 * the drawing holds some. CollectInput then shows the window modally. OnOK checks the multiplier,
 * the layer choice and the insertion point, and stores the multiplier and the point, which
 * UnitFactor and InsertionPoint read afterwards; the other answers read the controls when asked.
 * Slab and PointSupport are made once, as the window is constructed, from the model's next
 * templates.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.UI.Dialogs;

namespace IXRARIX.ConcreteSection.Dialogs
{
    /// <summary>
    /// The DXF import dialog. It lists the drawing's layers with what each holds; the user picks
    /// the layers, whether points become bars or vertices, which shapes become boundaries, the
    /// drawing's unit (and a multiplier), the pieces a circle is drawn with, an insertion point,
    /// and whether Y and Z swap. New areas and bars copy the project's next area and bar.
    /// </summary>
    public class ImportDXF : Window, IDXFImportControl
    {
        private readonly Action<bool> mBroadcastBusy;
        private readonly StackPanel mLayers = new StackPanel();
        /// <summary>
        /// The three radio buttons share one panel and have no GroupName, so WPF lets only one be
        /// checked; bars is the default.
        /// </summary>
        private readonly RadioButton mPointsAsBars = new RadioButton { Content = "Points as reinforcement", IsChecked = true, Margin = new Thickness(0, 2, 0, 2) };
        private readonly RadioButton mPointsAsVertices = new RadioButton { Content = "Points as vertices", Margin = new Thickness(0, 2, 0, 2) };
        private readonly RadioButton mPointsIgnored = new RadioButton { Content = "Ignore points", Margin = new Thickness(0, 2, 0, 2) };
        /// <summary>
        /// The shape boxes get their text, checked state and enabled state from Offer in
        /// SetInitialCounts.
        /// </summary>
        private readonly CheckBox mCircles = new CheckBox { Margin = new Thickness(0, 2, 0, 2) };
        private readonly CheckBox mEllipses = new CheckBox { Margin = new Thickness(0, 2, 0, 2) };
        private readonly CheckBox mPolylines = new CheckBox { Margin = new Thickness(0, 2, 0, 2) };
        private readonly CheckBox mSolids = new CheckBox { Margin = new Thickness(0, 2, 0, 2) };
        private readonly CheckBox mLayerNames = new CheckBox { Content = "Add the layer name to new boundary names", Margin = new Thickness(0, 2, 0, 2) };
        private readonly CheckBox mSwap = new CheckBox { Content = "Swap Y and Z", Margin = new Thickness(0, 2, 0, 2) };
        /// <summary>
        /// Holds unit names as strings; UnitFactor casts SelectedItem back to string to look up the
        /// factor.
        /// </summary>
        private readonly ComboBox mUnits = new ComboBox { MinWidth = 80 };
        private readonly TextBox mMultiply = new TextBox { Text = "1", MinWidth = 60 };
        /// <summary>
        /// Read only through ArcCircleSegments, which falls back to 24.
        /// </summary>
        private readonly TextBox mSegments = new TextBox { Text = "24", MinWidth = 60 };
        private readonly TextBox mInsertX = new TextBox { Text = "0", MinWidth = 60 };
        private readonly TextBox mInsertY = new TextBox { Text = "0", MinWidth = 60 };
        /// <summary>
        /// Written by OnOK from the multiply box; UnitFactor divides by it, and OnOK closes with OK
        /// only once it is positive.
        /// </summary>
        private double mMultiplyBy = 1.0;

        public ImportDXF(Window owner, Action<bool> broadcastBusy)
        {
            Owner = owner;
            mBroadcastBusy = broadcastBusy ?? (x => { });
            Title = "Import DXF";
            SizeToContent = SizeToContent.WidthAndHeight;
            ResizeMode = ResizeMode.NoResize;
            WindowStartupLocation = owner != null ? WindowStartupLocation.CenterOwner : WindowStartupLocation.CenterScreen;
            ShowInTaskbar = false;

            var panel = new StackPanel { Margin = new Thickness(12), MinWidth = 360 };
            panel.Children.Add(new TextBlock { Text = "Layers", FontWeight = FontWeights.Bold });
            // The height cap of 160 makes a drawing with many layers scroll instead of growing the
            // window.
            panel.Children.Add(new ScrollViewer { Content = mLayers, MaxHeight = 160, VerticalScrollBarVisibility = ScrollBarVisibility.Auto, Margin = new Thickness(0, 2, 0, 8) });
            panel.Children.Add(mPointsAsBars);
            panel.Children.Add(mPointsAsVertices);
            panel.Children.Add(mPointsIgnored);
            panel.Children.Add(new TextBlock { Text = "Boundaries from", FontWeight = FontWeights.Bold, Margin = new Thickness(0, 8, 0, 0) });
            panel.Children.Add(mPolylines);
            panel.Children.Add(mCircles);
            panel.Children.Add(mEllipses);
            panel.Children.Add(mSolids);
            panel.Children.Add(mLayerNames);
            foreach (string unit in Unit.unitOptionNames(ETUnit.LENGTH_SMALL_UNIT))
                mUnits.Items.Add(unit);
            // Preselects the unit the program shows lengths in; when that name is not among the
            // options, the first option is taken so a unit is selected.
            mUnits.SelectedItem = Unit.showUnit(ETUnit.LENGTH_SMALL_UNIT);
            if (mUnits.SelectedIndex < 0)
                mUnits.SelectedIndex = 0;
            panel.Children.Add(Row("Drawing unit", mUnits));
            panel.Children.Add(Row("Multiply drawing coordinates by", mMultiply));
            panel.Children.Add(Row("Pieces in a full circle", mSegments));
            panel.Children.Add(Row("Insert at X (" + Unit.showUnit(ETUnit.LENGTH_SMALL_UNIT) + ")", mInsertX));
            panel.Children.Add(Row("Insert at Y (" + Unit.showUnit(ETUnit.LENGTH_SMALL_UNIT) + ")", mInsertY));
            panel.Children.Add(mSwap);
            panel.Children.Add(DialogButtons.OkCancel(OnOK));
            Content = panel;
        }

        private static StackPanel Row(string label, Control input)
        {
            var row = new StackPanel { Orientation = Orientation.Horizontal, Margin = new Thickness(0, 2, 0, 2) };
            row.Children.Add(new TextBlock { Text = label, MinWidth = 200, VerticalAlignment = VerticalAlignment.Center });
            row.Children.Add(input);
            return row;
        }

        #region IDXFImportControl

        public void SetInitialCounts(List<DXFSupport.CadFileInformation> fileInformation, Point3D totalPointLineCircleCount, Point3D totalPolylineEllipseSolidCount)
        {
            // Cleared first so a second call does not list the layers twice.
            mLayers.Children.Clear();
            foreach (var layer in fileInformation)
            {
                // Tag keeps the layer name that ImportLayers reads back; every layer starts
                // checked.
                mLayers.Children.Add(new CheckBox
                {
                    Content = string.Format("{0}: {1} points, {2} polylines, {3} circles, {4} ellipses, {5} solids",
                        layer.Layer, layer.Points, layer.Polylines, layer.Circles, layer.Ellipses, layer.Solids),
                    Tag = layer.Layer,
                    IsChecked = true,
                });
            }
            // The totals arrive as coordinates: the first point's X and Z are points and circles
            // (its Y is not read here), the second's X, Y and Z are polylines, ellipses and
            // solids; (12, 0, 3) gives 12 points and 3 circles.
            int points = (int)totalPointLineCircleCount.X;
            int circles = (int)totalPointLineCircleCount.Z;
            int polylines = (int)totalPolylineEllipseSolidCount.X;
            int ellipses = (int)totalPolylineEllipseSolidCount.Y;
            int solids = (int)totalPolylineEllipseSolidCount.Z;
            Offer(mPolylines, polylines, "polylines");
            Offer(mCircles, circles, "circles");
            Offer(mEllipses, ellipses, "ellipses");
            Offer(mSolids, solids, "solids");
            mPointsAsBars.Content = string.Format("{0} points as reinforcement", points);
            mPointsAsBars.IsEnabled = mPointsAsVertices.IsEnabled = points > 0;
            // With no points both point options are disabled, so Ignore is checked to keep the
            // choice off a disabled button.
            if (points == 0)
                mPointsIgnored.IsChecked = true;
        }

        /// <summary>
        /// A type the drawing lacks ends unchecked and disabled, so its ImportSlab answer stays
        /// false; a type it has starts checked.
        /// </summary>
        private static void Offer(CheckBox box, int count, string name)
        {
            box.Content = string.Format("{0} {1}", count, name);
            box.IsChecked = count > 0;
            box.IsEnabled = count > 0;
        }

        public bool CollectInput()
        {
            // The program is ready while the dialog is up, and busy again for the import.
            mBroadcastBusy(false);
            bool accepted = ShowDialog() == true;
            mBroadcastBusy(accepted);
            return accepted;
        }

        /// <summary>
        /// These answers read their controls each time they are asked, so they hold the user's
        /// choice once CollectInput returns true.
        /// </summary>
        public bool ImportPointSupportsPoints => mPointsAsBars.IsChecked == true;

        public bool ImportVertices => mPointsAsVertices.IsChecked == true;

        public bool ImportSlabCircles => mCircles.IsChecked == true;

        public bool ImportSlabEllipse => mEllipses.IsChecked == true;

        public bool ImportSlabPolylines => mPolylines.IsChecked == true;

        public bool ImportSlabSolids => mSolids.IsChecked == true;

        /// <summary>
        /// Takes each checked layer box's Tag; OnOK refuses to close while this list is empty.
        /// </summary>
        public List<string> ImportLayers => mLayers.Children.OfType<CheckBox>().Where(c => c.IsChecked == true).Select(c => (string)c.Tag).ToList();

        /// <summary>
        /// Text that is not an integer, or a count below 3, gives 24: "2" or "abc" give 24, "36"
        /// gives 36.
        /// </summary>
        public int ArcCircleSegments => int.TryParse(mSegments.Text, out int segments) && segments >= 3 ? segments : 24;

        public bool SwapYandZ => mSwap.IsChecked == true;

        /// <summary>
        /// Drawing units per model unit: the chosen unit's factor over the multiplier.
        /// </summary>
        public double UnitFactor => Unit.unitFactor(ETUnit.LENGTH_SMALL_UNIT, (string)mUnits.SelectedItem) / mMultiplyBy;

        /// <summary>
        /// The insertion point OK read from the boxes.
        /// </summary>
        public IPoint3D InsertionPoint { get; private set; }

        /// <summary>
        /// Built once with the window, so every read returns the same Area; the static Model
        /// property is read here, so the project must hold a full Model when the dialog is
        /// constructed.
        /// </summary>
        public Area Slab { get; } = new Area(Model.NextAreaTemplate);

        public bool UserLayerNames => mLayerNames.IsChecked == true;

        /// <summary>
        /// A bar named "R" at the origin, copying the model's next reinforcement template, made
        /// once like Slab.
        /// </summary>
        public Reinforcement PointSupport { get; } = new Reinforcement("R", new Point3D(), Model.NextReinforcementTemplate);

        #endregion

        /// <summary>
        /// The import dialog reads the model's templates, which the read-only project view leaves out.
        /// </summary>
        private static Data.Structure.Model.Model Model => (Data.Structure.Model.Model)CS.Controller.Project.Model;

        /// <summary>
        /// The checks run in order, multiplier, layers, insertion point, and each failure shows a
        /// message and leaves the window open.
        /// </summary>
        private void OnOK()
        {
            // A blank box counts as 1; the text is parsed with the user's culture, so the decimal
            // separator follows system settings, and zero or negative is refused.
            if (!double.TryParse(MultiplyText(), NumberStyles.Float, CultureInfo.CurrentCulture, out mMultiplyBy) || mMultiplyBy <= 0.0)
            {
                MessageBox.Show(this, "Please enter a positive value in the Multiply Drawing Coordinates By box.", Title);
                return;
            }
            if (!ImportLayers.Any())
            {
                MessageBox.Show(this, "Please choose at least one layer.", Title);
                return;
            }
            // Both coordinates are parsed as lengths in the shown unit; any value sign is
            // accepted.
            double x = Unit.parse(ETUnit.LENGTH_SMALL_UNIT, mInsertX.Text, out ETUnitError errorX, ETUnitRange.ANY_VALUE);
            double y = Unit.parse(ETUnit.LENGTH_SMALL_UNIT, mInsertY.Text, out ETUnitError errorY, ETUnitRange.ANY_VALUE);
            if (errorX != ETUnitError.NO_UNIT_ERROR || errorY != ETUnitError.NO_UNIT_ERROR)
            {
                MessageBox.Show(this, "Please enter the insertion point as two lengths.", Title);
                return;
            }
            // The point gets only X and Y from the dialog.
            InsertionPoint = new Point3D(x, y);
            // Setting DialogResult closes the window and makes ShowDialog in CollectInput return
            // true.
            DialogResult = true;
        }

        /// <summary>
        /// Whitespace or an empty box is read as "1", so the multiplier is optional.
        /// </summary>
        private string MultiplyText() => string.IsNullOrWhiteSpace(mMultiply.Text) ? "1" : mMultiply.Text;
    }
}
