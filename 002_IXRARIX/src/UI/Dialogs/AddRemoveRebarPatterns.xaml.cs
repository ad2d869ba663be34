/*
 * Runs a modal WPF dialog for editing a list of slab rebar patterns, each a bar size and a
 * spacing. Show flattens the incoming optimization sets into the working list. If the dialog
 * closes with a true result, Show returns a new OptimizationSets built from that list; otherwise
 * it returns null. Add and Remove change only the working list and then call RefreshPatterns.
 * RefreshPatterns rebuilds the text-keyed dictionary and the list box from that list, then decides
 * again whether Add is enabled. Each list row holds the pattern text, a tab, and the formatted
 * per-width quantity.
 */
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Utility;
using IXRARIX.Design.Members;
using IXRARIX.Design.Members.Concrete;
using IXRARIX.Design.Plates.Concrete;
using IXRARIX.Globalization.Base;
using IXRARIX.Globalization.Design;
using IXRARIX.UI.Utilities;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace IXRARIX.UI.Dialogs
{
	/// <summary>
	/// Interaction logic for AddRemoveRebarPatterns.xaml
	/// </summary>
	public partial class AddRemoveRebarPatterns : Window
	{
		/// <summary>
		/// Formats a pattern's AreaPerInch for the part of each list row after the tab.
		/// </summary>
		private Func<double, string> PerUnitWidth;
		/// <summary>
		/// Working list that is edited and returned; it can hold repeats, which the dictionary
		/// shows only once.
		/// </summary>
		private List<SlabRebarSet> patterns;
		/// <summary>
		/// Maps each pattern's Text(true) to the first pattern found with that text; it is rebuilt
		/// on every refresh.
		/// </summary>
		private Dictionary<string, SlabRebarSet> patternDictionary;
		/// <summary>
		/// Maps combo display names back to sizes so the selected string can be turned into a
		/// RebarSize.
		/// </summary>
		private Dictionary<string, RebarSize> barDictionary;

		// ------------------ UI ------------------ //

		public static OptimizationSets Show(OptimizationSets patterns, bool isSingle, Func<double, string> showQuanityPerUnitWidth)
		{
			AddRemoveRebarPatterns dialog = new AddRemoveRebarPatterns(patterns, isSingle, showQuanityPerUnitWidth);
			if (dialog.ShowDialog() == true)
				return new OptimizationSets(dialog.patterns);
			return null;
		}

		private AddRemoveRebarPatterns(OptimizationSets patterns, bool isSingle, Func<double, string> showQuanityPerUnitWidth)
		{
			this.patternDictionary = new Dictionary<string, SlabRebarSet>();
			this.barDictionary = new Dictionary<string, RebarSize>();
			IXRARIX.UI.Utilities.WindowOwner.TrySetOwner(this);
			this.InitializeComponent();
			// The spacing handler is attached after InitializeComponent, because BarSpacing exists
			// only from that point.
			this.BarSpacing.SetUnitTypeAndRange(IXRARIX.Core.Units.ETUnit.LENGTH_SMALL_UNIT, IXRARIX.Core.Units.ETUnitRange.POSITIVE_VALUE, double.MinValue, double.MaxValue);
			this.BarSpacing.PropertyChanged += this.BarSpacing_PropertyChanged;
			this.patterns = patterns.Flat(isSingle).ToList();
			this.PerUnitWidth = showQuanityPerUnitWidth;
		}

		private void Close_Click(object sender, RoutedEventArgs e)
		{
			// An empty list blocks closing, while more than eight patterns only shows a warning
			// and the dialog still closes with true.
			if (patterns.Any() == false)
			{
				MessageBox.Show(LanguageResource.NO_PATTERNS, LanguageResource.QUESTION, MessageBoxButton.OK, MessageBoxImage.Exclamation);
				return;
			}
			if (patterns.Count() > 8)
			{
				MessageBox.Show(LanguageResource.TOO_MANY_PATTERNS,
					LanguageResource.QUESTION, MessageBoxButton.OK, MessageBoxImage.Asterisk);
			}
			// Setting DialogResult closes the window and makes ShowDialog return true.
			DialogResult = true;
		}

		private string PatternToString(SlabRebarSet p)
		{
			return p.Text(true);
		}

		private void AddRemoveRebarPatterns_Loaded(object sender, RoutedEventArgs e)
		{
			this.patternDictionary.Clear();
			// Fills the size combo, then defaults to the first size at a spacing of 12.0.
			foreach (RebarSize size in Rebar.Sizes)
			{
				this.BarCombo.Items.Add(Rebar.RebarSizeName(size));
				this.barDictionary.Add(Rebar.RebarSizeName(size), size);
			}
			this.BarCombo.SelectedIndex = 0;
			this.BarSpacing.Value = 12.0;
			this.RefreshPatterns();
		}

		private void CurrentPatternsListBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			// Remove stays disabled unless something is selected and more than one distinct
			// pattern is listed.
			this.RemovePatternButton.IsEnabled = this.CurrentPatternsListBox.SelectedItems.Count > 0 && this.patternDictionary.Count() > 1;
		}

		private void RefreshPatterns()
		{
			this.patternDictionary.Clear();
			this.CurrentPatternsListBox.Items.Clear();
			foreach (SlabRebarSet pattern in this.patterns)
			{
				// Skips a pattern whose text already maps to an equal pattern, so repeats from the
				// working list appear only once.
				if (this.patternDictionary.Contains(new KeyValuePair<string, SlabRebarSet>(pattern.Text(true), pattern)))
					continue;
				this.patternDictionary.Add(pattern.Text(true), pattern);
				string perUnitWidth = this.PerUnitWidth(pattern.AreaPerInch);
				string text = pattern.Text(true) + "\t" + perUnitWidth;
				this.CurrentPatternsListBox.Items.Add(text);
			}
			// The dictionary has just changed, so the Add check must run again.
			this.BarCombo_SelectionChanged(null, null);
		}

		private void BarCombo_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			// Add is disabled while the spacing field reports an error, or when the chosen size
			// and spacing are already listed.
			if (this.BarSpacing.Error != null && this.BarSpacing.Error.Length > 0)
			{
				this.AddButton.IsEnabled = false;
				return;
			}
			RebarSize barSize = this.barDictionary[this.BarCombo.SelectedItem.ToString()];
			double width = this.BarSpacing.Value;
			foreach (KeyValuePair<string, SlabRebarSet> pair in this.patternDictionary)
			{
				// Spacing is compared with DoubleUtility.Equals rather than ==, so a typed value
				// can match a listed spacing.
				if (DoubleUtility.Equals(pair.Value.Spacing, width) && pair.Value.Size == barSize)
				{
					this.AddButton.IsEnabled = false;
					return;
				}
			}
			this.AddButton.IsEnabled = true;
		}

		private void BarSpacing_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
		{
			// Spacing edits run the same Add check as a change of size.
			this.BarCombo_SelectionChanged(sender, null);
		}

		private void AddPatternButton_Click(object sender, RoutedEventArgs e)
		{
			if (this.BarSpacing.Error != null && this.BarSpacing.Error.Length > 0)
			{
				this.AddButton.IsEnabled = false;
				return;
			}
			SlabRebarSet pattern;
			RebarSize barSize = this.barDictionary[this.BarCombo.SelectedItem.ToString()];
			double width = this.BarSpacing.Value;
			pattern = new SlabRebarSet(barSize, width);
			this.patterns.Add(pattern);
			this.RefreshPatterns();
		}

		private void RemovePatternButton_Click(object sender, RoutedEventArgs e)
		{
			List<SlabRebarSet> selected = new List<SlabRebarSet>();
			foreach (string pattern in this.CurrentPatternsListBox.SelectedItems)
			{
				// Recovers the dictionary key by taking the row text before the tab, which matches
				// the format built in RefreshPatterns.
				string key = pattern.Before('\t');
				if (this.patternDictionary.Keys.Contains<string>(key) == false) continue;
				selected.Add(this.patternDictionary[key]);
			}
			foreach (SlabRebarSet pattern in selected)
			{
				// List.Remove drops only the first equal entry, so a pattern repeated in the
				// working list stays until it is removed again.
				this.patterns.Remove(pattern);
			}
			this.RefreshPatterns();
		}
	}
}
