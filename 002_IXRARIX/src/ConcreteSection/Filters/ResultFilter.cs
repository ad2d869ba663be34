/*
 * Holds the display settings for result graphics of a concrete section: the chosen result case,
 * whether concrete and reinforcement results are drawn, the result type, legends, labels and
 * colour bands. One shared instance is reached through Filter, and ResetInstance drops it so the
 * next access builds a new one. OnChange rebuilds the result case list from the open project's
 * results, keeping the chosen case if it is still listed and otherwise falling back to the first.
 * Visible(propertyName, categoryName) hides property grid entries that have no effect under the
 * current settings or results, while Visible(IBaseData) lets through only results in the chosen
 * case. Write and Read store the settings in one fixed order between two copies of a version
 * marker.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using ActiproSoftware.Windows.Extensions;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;
using IXRARIX.UI.Utilities;

namespace IXRARIX.ConcreteSection.Filters
{
   public class ResultFilter : BaseFilter
   {
      #region Fields...

      /// <summary>
      /// The chosen case. It is null when the list is empty, and it is kept across a rebuild only
      /// if the rebuilt list still contains it.
      /// </summary>
      private ResultCase mVisibleResultCase;

      /// <summary>
      /// Wrappers that pair each project ResultCase with its FullName. The same collection instance
      /// is handed out by VisibleResultCaseOptions, so it is cleared and refilled in place rather
      /// than replaced.
      /// </summary>
      private readonly ObservableCollection<DisplayRC<ResultCase>> mResultCases = new ObservableCollection<DisplayRC<ResultCase>>();

		private bool mShowModel = false;
		private bool mShowLoads = true;

		private bool mShowConcrete = true;
		private bool mShowReinforcement = true;
		private bool mUseReinforcementColorBands = false;
		private int mReinforcementResultColorBands = 3;
		private bool mUseConcreteColorBands = false;
		private int mConcreteResultColorBands = 3;

		private ReinforcementResultType mReinforcementResult = ReinforcementResultType.AverageStress;
		private bool mReinforcementResultLabels = true;
      private bool mReinforcementResultLegend = true;

      private ConcreteResultType mConcreteResult = ConcreteResultType.Stress;
      private bool mConcreteResultLegend = true;

      /// <summary>
      /// Created lazily by Filter and set back to null by ResetInstance.
      /// </summary>
      private static ResultFilter mInstance;

      #endregion

      #region Constructor...

      /// <summary>
      /// Private, so Filter is the only way to get an instance.
      /// </summary>
      private ResultFilter()
      {
      }

      #endregion

      #region Properties...

      /// <summary>
      /// The instance is built on first access. After ResetInstance, the next access returns a new
      /// filter with default settings, because nothing is carried over from the old one.
      /// </summary>
      [Browsable(false)]
      public static ResultFilter Filter { get => mInstance ?? (mInstance = new ResultFilter()); }

      /// <summary>
      /// This is a limitation on how the backend filters work.
      /// There can only be 1 instance.  
      /// For graphic views we want to reset this filter so it is available for the new view.
      /// </summary>
      public static void ResetInstance()
      {
          // The old instance's wrappers are emptied before it is dropped, so any wrapper still
          // held by a view no longer points at a result case.
          mInstance?.ClearResults();
         mInstance = null;
      }

      #endregion

      #region Methods...

      /// <summary>
      /// Rebuilds the case list from the project's results. With no open project the list is left
      /// empty and the chosen case is not touched.
      /// </summary>
      private void InitializeResultCases()
      {
         ClearResults();

         if (!CS.Controller.IsProjectOpen)
            return;

         mResultCases.AddRange(CS.Controller.Project.Results.Select(r => new DisplayRC<ResultCase>(r, r.FullName)));

         // If the chosen case is gone, the first case is chosen instead, or null when there are no
         // results. The field is set directly, so no change notification is raised here.
         if (!mResultCases.Any(c => c.Case == mVisibleResultCase))
         {
            mVisibleResultCase = mResultCases.FirstOrDefault()?.Case;
         }
      }

      /// <summary>
      /// Each wrapper's Case is set to null before the list is cleared, so stale wrappers held
      /// elsewhere stop referring to old results.
      /// </summary>
      private void ClearResults()
      {
         foreach (var c in mResultCases)
         {
            c.Case = null;
         }
         mResultCases.Clear();
      }

		/// <summary>
		/// With no open project the list is only cleared. Analysis, result deletion, data changes
		/// and ChangeType.None rebuild the list. A FilterChange on the reinforcement or area name
		/// filter only raises a bool property change, which prompts listeners to redraw.
		/// </summary>
		public void OnChange(Change change)
		{
			if (!CS.Controller.IsProjectOpen)
				ClearResults();
			else if (change.Type == ChangeType.AnalysisDone || change.DeleteAnalysisResults || change.Type == ChangeType.None || change.Type == ChangeType.Data)
         {
            InitializeResultCases();
			}
			else if (change is FilterChange filter)
			{
				if (filter.ChangedProperty == "ReinforcementNameFilter")
				{
					OnFilterPropertyChanged(nameof(ShowReinforcement), typeof(bool));
				}
				else if (filter.ChangedProperty == "AreaNameFilter")
				{
					OnFilterPropertyChanged("ShowAreas", typeof(bool));
				}
			}
		}

      #endregion

      #region Object Properties...

      [Browsable(false)]
      public ObservableCollection<DisplayRC<ResultCase>> VisibleResultCaseOptions { get => mResultCases; }

		[Browsable(false)]
      public DisplayRC<ResultCase> VisibleDisplayRC
      {
         // Finds the wrapper whose Case equals the chosen case, or returns null if none matches.
         // The null-conditional guards against null entries in the list.
         get => mResultCases.FirstOrDefault(c => c?.Case == mVisibleResultCase);
         set => VisibleResultCase = value?.Case;
      }

		[Browsable(false)]
		public ResultCase VisibleResultCase
		{
			// The getter goes through VisibleDisplayRC, so it returns null when the field still
			// holds a case that is no longer in the list.
			get => VisibleDisplayRC?.Case;
			set
			{
				// Null, a case not in the list, and the current value are all ignored. So this
				// property can never clear the choice, and it notifies only on a real change.
				if (value != null && mResultCases.Select(c => c.Case).Contains(value) && mVisibleResultCase != value)
				{
					mVisibleResultCase = value;

					OnFilterPropertyChanged(nameof(VisibleResultCase), typeof(DisplayRC<ResultCase>));
				}
			}
		}

		[Category("Results")]
      [DisplayName("Overlay Model")]
      [Description("Show model information")]
      public bool ShowModel
      {
         get => mShowModel;
         set
         {
            if (mShowModel != value)
            {
               mShowModel = value;
               OnFilterPropertyChanged(nameof(ShowModel), typeof(DisplayRC<ResultCase>));
            }
         }
      }

      [Category("Results")]
      [DisplayName("Show Loads")]
      [Description("Show or hide contributing loads.")]
      public bool ShowLoads
      {
         get => mShowLoads;
         set
         {
            if (mShowLoads != value)
            {
               mShowLoads = value;
               OnFilterPropertyChanged(nameof(ShowLoads), typeof(DisplayRC<ResultCase>));
            }
         }
      }

      /// <summary>
      /// Besides this flag, ShowConcrete also hides the whole "Concrete Results" category in
      /// Visible when it is false.
      /// </summary>
      [Category("Show or Hide Deformed")]
      [DisplayName("Concrete")]
      [BooleanText("Shown", "Hidden")]
      [Description("Show or hide concrete results in the graphic view.  Shift+Click to \r\nonly show concrete results.")]
      public bool ShowConcrete
      {
         get => mShowConcrete;
         set
         {
            if (mShowConcrete != value)
            {
               mShowConcrete = value;
               OnFilterPropertyChanged(nameof(ShowConcrete), typeof(bool));
            }
         }
      }

      /// <summary>
      /// When false, this also hides the whole "Reinforcement Results" category in Visible.
      /// </summary>
      [Category("Show or Hide Deformed")]
      [DisplayName("Reinforcement")]
      [BooleanText("Shown", "Hidden")]
      [Description("Show or hide reinforcement in the graphic view.  Shift+Click to \r\nonly show reinforcement.")]
      public bool ShowReinforcement
      {
         get => mShowReinforcement;
         set
         {
            if (mShowReinforcement != value)
            {
               mShowReinforcement = value;
               OnFilterPropertyChanged(nameof(ShowReinforcement), typeof(bool));
            }
         }
      }

      #region Concrete Results...

      [Category("Concrete Results")]
      [DisplayName("Result Type")]
      public ConcreteResultType ConcreteResult
      {
         get => mConcreteResult;
         set
         {
            if (mConcreteResult != value)
            {
               mConcreteResult = value;
				   OnFilterPropertyChanged(nameof(ConcreteResult));
            }
         }
      }

      [Category("Concrete Results")]
      [DisplayName("Legend")]
      public bool ConcreteResultLegend
      {
         get => mConcreteResultLegend;
         set
         {
            if (mConcreteResultLegend != value)
            {
               mConcreteResultLegend = value;
               OnFilterPropertyChanged(nameof(ConcreteResultLegend));
            }
         }
      }

		[Category("Concrete Results")]
		[DisplayName("Color Bands")]
		[Description("Use distinct color bands for color display of concrete results.")]
		public bool UseConcreteResultColorBands
		{
			get => mUseConcreteColorBands;
			set
			{
				if (mUseConcreteColorBands != value)
				{
					mUseConcreteColorBands = value;
					OnFilterPropertyChanged(nameof(UseConcreteResultColorBands));
				}
			}
		}

		/// <summary>
		/// The setter does no range check of its own. Any value passes here, and only the
		/// IntValueRange attribute constrains input through the grid.
		/// </summary>
		[Category("Concrete Results")]
		[DisplayName("# Color Bands")]
		[Description("The number of color bands to use.")]
		[IntValueRange(10, 3)]
		public int ConcreteResultColorBands
		{
			get => mConcreteResultColorBands;
			set
			{
				if (mConcreteResultColorBands != value)
				{
					mConcreteResultColorBands = value;
					OnFilterPropertyChanged(nameof(ConcreteResultColorBands));
				}
			}
		}

		#endregion

		#region Reinforcement Results...

      [Category("Reinforcement Results")]
      [DisplayName("Result Type")]
      public ReinforcementResultType ReinforcementResult
      {
         get => mReinforcementResult;
         set
         {
            if (mReinforcementResult != value)
            {
				   mReinforcementResult = value;
               OnFilterPropertyChanged(nameof(ReinforcementResult));
            }
         }
      }

      [Category("Reinforcement Results")]
      [DisplayName("Label Values")]
      public bool ReinforcementResultLabels
      {
         get => mReinforcementResultLabels;
         set
         {
            if (mReinforcementResultLabels != value)
            {
               mReinforcementResultLabels = value;
               OnFilterPropertyChanged(nameof(ReinforcementResultLabels));
            }
         }
      }

      [Category("Reinforcement Results")]
      [DisplayName("Legend")]
      public bool ReinforcementResultLegend
      {
         get => mReinforcementResultLegend;
         set
         {
            if (mReinforcementResultLegend != value)
            {
               mReinforcementResultLegend = value;
               OnFilterPropertyChanged(nameof(ReinforcementResultLegend));
            }
         }
      }

      [Category("Reinforcement Results")]
      [DisplayName("Color Bands")]
      [Description("Use distinct color bands for color display of reinforcement results.")]
      public bool UseReinforcementResultColorBands
      {
         get => mUseReinforcementColorBands;
         set
         {
            if (mUseReinforcementColorBands != value)
            {
               mUseReinforcementColorBands = value;
               OnFilterPropertyChanged(nameof(UseReinforcementResultColorBands));
            }
         }
      }

		[Category("Reinforcement Results")]
		[DisplayName("# Color Bands")]
		[Description("The number of color bands to use.")]
		[IntValueRange(10, 3)]
		public int ReinforcementResultColorBands
		{
			get => mReinforcementResultColorBands;
			set
			{
				if (mReinforcementResultColorBands != value)
				{
					mReinforcementResultColorBands = value;
					OnFilterPropertyChanged(nameof(ReinforcementResultColorBands));
				}
			}
		}

      #endregion

      #endregion

      #region BaseFilter Implementations...

      /// <summary>
      /// The category checks run first and can hide a property before its name is looked at. Names
      /// not listed below, and every name when no project is open, fall through to the base class.
      /// </summary>
      public override bool Visible(string propertyName, string categoryName)
      {
         if (CS.Controller.IsProjectOpen)
         {
            switch (categoryName)
            {
               case "Concrete Results":
                  // For example, with ShowConcrete false, ConcreteResultLegend is hidden even when
                  // areas exist and a result type is set.
                  if (!mShowConcrete || !CS.Controller.Project.Results.Any()) return false;
                  break;
               case "Reinforcement Results":
                  // All over an empty result set is true, so this category is also hidden when the
                  // project has no results at all.
                  if (!mShowReinforcement || CS.Controller.Project.Results.All(r => !r.ReinforcementResults.Any())) return false;
                  break;
            }

            switch (propertyName)
            {
               case nameof(ResultCase):
                  return true;
               case nameof(ShowLoads):
                  // Loads can only be toggled while the model overlay is on.
                  return this.ShowModel;
					case nameof(ShowConcrete):
						return CS.Controller.Project.Results.Any();
					case nameof(ShowReinforcement):
						return CS.Controller.Project.Results.Any(c => c.ReinforcementResults.Any());

					case nameof(UseConcreteResultColorBands):
                  return this.mConcreteResult != ConcreteResultType.None;
               // The band count needs two things: a concrete result type other than None, and
               // colour bands turned on. Either one failing hides it.
               case nameof(ConcreteResultColorBands):
						if (mConcreteResult == ConcreteResultType.None)
							return false;
                  return this.mUseConcreteColorBands;

               case nameof(ReinforcementResultLabels):
               // A string literal, so it is matched only when the grid asks for that exact name.
               case "ReinforcementResultDisplay":
               case nameof(ReinforcementResultLegend):
                  if (this.mReinforcementResult == ReinforcementResultType.None)
                     return false;
                  return true;
               case nameof(UseReinforcementResultColorBands):
						return this.mReinforcementResult != ReinforcementResultType.None;
               case nameof(ReinforcementResultColorBands):
						if (this.mReinforcementResult == ReinforcementResultType.None)
							return false;
						return this.mUseReinforcementColorBands;

					case nameof(ConcreteResultLegend):
                  // Needs at least one area in the project. The result type is read through the
                  // shared Filter instance rather than this object.
                  if (CS.Controller.Project.Areas.Count() < 1)
                     return false;
                  return Filter.ConcreteResult != ConcreteResultType.None;
            }
         }

         return base.Visible(propertyName, categoryName);
      }

      #endregion

		/// <summary>
		/// Maps the text shown in the grid to each enum value. EnumConverter returns it for
		/// ConcreteResult.
		/// </summary>
		public static readonly Dictionary<string, Enum> mConcreteResultConverter = new Dictionary<string, Enum>
            {
                { "None", ConcreteResultType.None },
                { "Conc. Strain", ConcreteResultType.Strain },
                { "Conc. Stress", ConcreteResultType.Stress }
            };

		/// <summary>
		/// Display text for each reinforcement result type, returned by EnumConverter for
		/// ReinforcementResult.
		/// </summary>
		public static readonly Dictionary<string, Enum> mReinforcementResultConverter = new Dictionary<string, Enum>
            {
                { "None", ReinforcementResultType.None },
                { "Reinf. Force", ReinforcementResultType.Force },
                { "Reinf. Average Stress", ReinforcementResultType.AverageStress },
                { "Reinf. Maximum Stress", ReinforcementResultType.MaximumStress },
                { "Reinf. Minimum Stress", ReinforcementResultType.MinimumStress },
                { "Reinf. Stress Variation", ReinforcementResultType.VariedStress },
                { "Reinf. Average Strain", ReinforcementResultType.AverageStrain },
                { "Reinf. Maximum Strain", ReinforcementResultType.MaximumStrain },
                { "Reinf. Minimum Strain", ReinforcementResultType.MinimumStrain },
                { "Reinf. Strain Variation", ReinforcementResultType.VariedStrain } 
            };

		/// <summary>
		/// Chooses the text map for the two result type properties and defers to the base class for
		/// any other property.
		/// </summary>
		public override IReadOnlyDictionary<string, Enum> EnumConverter(string propertyName)
      {
         if (propertyName == nameof(ConcreteResult))
            return mConcreteResultConverter;
         else if (propertyName == nameof(ReinforcementResult))
            return mReinforcementResultConverter;
         return base.EnumConverter(propertyName);
      }

      public override bool Visible(IBaseData dataObj)
      {
         // Only Result objects inside the chosen case pass, and nothing passes when no case is
         // chosen. The base check runs last, so it is skipped for objects already rejected.
         return dataObj is Result result && mVisibleResultCase != null && mVisibleResultCase.Contains(result) && base.Visible(dataObj);
      }

      /// <summary>
      /// Name filtering is turned off for results: every object passes.
      /// </summary>
      public override bool PassesNameFilter(IBaseData data) { return true; }

      public enum ConcreteResultType { None, Strain, Stress }
      public enum ReinforcementResultType { None, Force, AverageStress, MaximumStress, MinimumStress, VariedStress, AverageStrain, MaximumStrain, MinimumStrain, VariedStrain }

      #region Data...

      /// <summary>
      /// The layout is a version marker, the base data, the fields in a fixed order, then the same
      /// marker again. The chosen case and the case list are not stored, so they are rebuilt from
      /// the project after loading.
      /// </summary>
      public override void Write(BinaryWriter stream)
      {
         stream.Write(20170622);
         base.Write(stream);
         stream.Write(mShowReinforcement);
         stream.Write(mShowModel);
         stream.Write(mShowLoads);
         // Enums are written as their int values, so reordering either enum changes what a saved
         // file reads back as.
         stream.Write((int)mConcreteResult);
         stream.Write(mConcreteResultLegend);
         stream.Write((int)mReinforcementResult);
         stream.Write(mReinforcementResultLabels);
         stream.Write(mReinforcementResultLegend);
         stream.Write(mShowConcrete);
         stream.Write(mUseConcreteColorBands);
         stream.Write(mConcreteResultColorBands);
         stream.Write(mUseReinforcementColorBands);
         stream.Write(mReinforcementResultColorBands);
         stream.Write(20170622);
      }

      public override void Read(BinaryReader stream)
      {
         // The value returned by the leading check is passed to DoubleCheckVersion after the last
         // field, pairing it with the trailing marker that Write emits. Any field added must be
         // written and read at the same position.
         int v = ReadFile.CheckVersion(stream, nameof(ResultFilter), 20170622);

         base.Read(stream);
         mShowReinforcement = stream.ReadBoolean();
         mShowModel = stream.ReadBoolean();
         mShowLoads = stream.ReadBoolean();
         mConcreteResult = (ConcreteResultType)stream.ReadInt32();
         mConcreteResultLegend = stream.ReadBoolean();
         mReinforcementResult = (ReinforcementResultType)stream.ReadInt32();
         mReinforcementResultLabels = stream.ReadBoolean();
         mReinforcementResultLegend = stream.ReadBoolean();
         mShowConcrete = stream.ReadBoolean();
         mUseConcreteColorBands = stream.ReadBoolean();
         // Read back as stored, with no range check, just as the setter does none.
         mConcreteResultColorBands = stream.ReadInt32();
         mUseReinforcementColorBands = stream.ReadBoolean();
         mReinforcementResultColorBands = stream.ReadInt32();
         ReadFile.DoubleCheckVersion(stream, v);

         // Fields were assigned directly, bypassing the setters and their notifications. So one
         // change is raised after the whole record has been read.
         OnPropertyChanged("");
      }
      #endregion
   }
}
