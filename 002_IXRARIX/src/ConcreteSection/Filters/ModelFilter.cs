/*
 * Holds the model view's display options in a single lazily created instance. These options are
 * show and hide flags, two name filters, a snap-point count, a draw mode and the service case
 * whose loads are shown. Each setter stores its field only when the value differs, then calls the
 * base class's OnFilterPropertyChanged with the property name and an object type or null. OnChange
 * rebuilds the service case list from the open project and keeps the chosen case ID pointing at a
 * listed case. Visible and CategoryStartsExpanded shape the property grid, and Write and Read
 * persist every field in one fixed order framed by a version marker. FilterChange carries a
 * changed property name and object type as a Window change.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Graphics;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;
using IXRARIX.ConcreteSection.Controls;
using IXRARIX.ConcreteSection.Data.Results;

namespace IXRARIX.ConcreteSection.Filters
{
	public class ModelFilter : BaseFilter
	{
		#region Properties for myself

		bool mShowReinforcement;
		bool mShowReinforcementName;
		bool mShowReinforcementShape;

		bool mShowColumnLines;
		bool mShowDimensionLines;

		bool mShowAreas;
		bool mShowAreaName;
		bool mShowAreaMaterial;
		bool mShowAreaArea;
		bool mShowAreaShrink;
		bool mShowAreaVertices;
		bool mShowAreaVertexNames;

		bool mShowMesh;

		bool mShowLoads;
		bool mShowLoadValues;

		private int mAreaSnaps;

		/// <summary>
		/// ID of the shown service case, with -2 used when none is chosen. The case is kept by ID
		/// rather than by reference, so it can be matched again after OnChange rebuilds the list.
		/// </summary>
		private int mVisibleServiceCase;
		/// <summary>
		/// Project service cases with non-empty ones first. The field is readonly and only cleared
		/// and refilled, so VisibleLoadCaseOptions hands out the same collection across rebuilds.
		/// </summary>
		private readonly ObservableCollection<ServiceCase> mServiceCases;
		private DrawMode mDrawMode;

		private NameFilter mReinforcementNameFilter;
		private NameFilter mAreaNameFilter;
		#endregion

		#region Instance
		static ModelFilter mInstance;
		private ModelFilter()
		{
			// Reinforcement, column lines, dimension lines, areas, vertices and loads start shown,
			// and every other flag keeps the false default.
			mShowReinforcement = true;

			mShowColumnLines = true;
			mShowDimensionLines = true;

			mShowAreas = true;
			mShowAreaVertices = true;

			mShowLoads = true;

			mAreaSnaps = ConcreteSection.Data.Preferences.DefaultSnapPoints.IntValue;

			mVisibleServiceCase = -2;
			mServiceCases = new ObservableCollection<ServiceCase>();
			mReinforcementNameFilter = new NameFilter();
			mAreaNameFilter = new NameFilter();
			// Fills the case list at once, so a new instance already points at a case when a
			// project is open.
			OnChange(new ConcreteSection.Data.Change(ConcreteSection.Data.ChangeType.Project));
		}

		///<summary> Create or get the current instance.</summary>
		[Browsable(false)]
		public static ModelFilter Filter
		{
			// The first access builds the instance, which runs OnChange against whatever project
			// is open at that moment.
			get { if (mInstance == null) { mInstance = new ModelFilter(); } return mInstance; }
		}

		///<summary> Reset the current instance.</summary>
		public static void ResetInstance()
		{
			// Empties the old instance's case list before dropping it, so anything still bound to
			// VisibleLoadCaseOptions sees no cases. The next Filter access builds a fresh instance
			// with default flags.
			mInstance?.mServiceCases.Clear();
			mInstance = null;
		}

		/// <summary>Resets the visible service case.</summary>
		public void ResetVisibleCase()
		{
			// Clears the choice without raising a change. The next Project or Data OnChange then
			// falls back to the first listed case, unless some case carries ID -2.
			mVisibleServiceCase = -2;
		}
		#endregion

		#region ModelFilter Properties

		[Category("Show or Hide"), BooleanText("Shown", "Hidden")]
		[DisplayName("Column Lines")]
		[Description("Show or hide column lines in the graphic view.")]
		public bool ShowColumnLines
		{
			get { return false; }
			set
			{
				if (mShowColumnLines != value)
				{
					mShowColumnLines = value;
					// This setter and ShowDimensionLines both also report
					// ShowColumnLinesOrDimensionLines, because that read-only property has no
					// setter of its own to announce it.
					OnFilterPropertyChanged("ShowColumnLines", typeof(ShowDummyObject));
					OnFilterPropertyChanged("ShowColumnLinesOrDimensionLines", typeof(ShowDummyObject));
				}
			}
		}

		[DisplayName("Dimension Lines")]
		[Category("Show or Hide"), BooleanText("Shown", "Hidden")]
		[Description("Show or hide dimension lines in the graphic view.")]
		public bool ShowDimensionLines
		{
			get { return mShowDimensionLines; }
			set
			{
				if (mShowDimensionLines != value)
				{
					mShowDimensionLines = value;
					OnFilterPropertyChanged("ShowDimensionLines", typeof(ShowDummyObject));
					OnFilterPropertyChanged("ShowColumnLinesOrDimensionLines", typeof(ShowDummyObject));
				}
			}
		}

		[Browsable(false)]
		public bool ShowColumnLinesOrDimensionLines { get { return ShowColumnLines || ShowDimensionLines; } }

		[Description("Show or hide reinforcement in the graphic view.  Shift+Click to only \r\nshow reinforcement."), BooleanText("Shown", "Hidden")]
		[DisplayName("Reinforcement")]
		[Category("Show or Hide")]
		public bool ShowReinforcement
		{
			get { return mShowReinforcement; }
			set
			{
				if (mShowReinforcement != value)
				{
					mShowReinforcement = value;
					OnFilterPropertyChanged("ShowReinforcement", typeof(ReinforcementDummyObject));
				}
			}
		}

		[Category("Show or Hide"), BooleanText("Shown", "Hidden")]
		[Description("Show or hide concrete area boundaries in the graphic view.  Shift+Click to only \r\nshow areas.")]
		[DisplayName("Concrete Boundaries")]
		public bool ShowAreas
		{
			get { return mShowAreas; }
			set
			{
				if (mShowAreas != value)
				{
					mShowAreas = value;
					OnFilterPropertyChanged("ShowAreas", typeof(Area));
				}
			}
		}

		[Description("Show or hide loads in the graphic view."), BooleanText("Shown", "Hidden")]
		[DisplayName("Loads"), Category("Show or Hide")]
		public bool ShowLoads
		{
			get { return mShowLoads; }
			set
			{
				if (mShowLoads != value)
				{
					mShowLoads = value;
					OnFilterPropertyChanged("ShowLoads", typeof(Load));
				}
			}
		}



		[DisplayName("Name"), Category("Reinforcement Details"), BooleanText("Shown", "Hidden")]
		[Description("Displays reinforcement names.  Hint: Good names make it \r\neasier to keep track of results.")]
		public bool ShowReinforcementName
		{
			get { return mShowReinforcementName; }
			set
			{
				if (mShowReinforcementName != value)
				{
					mShowReinforcementName = value;
					OnFilterPropertyChanged("ShowReinforcementName", null);
				}
			}
		}

		[DisplayName("  Name Filter"), Category("Reinforcement Details")]
		[Description("Enter a list of names or prefix values to show only those items \r\nmatching the prefix. Examples:\r\n     A, B = Show if name starts with A or B\r\n     !C, D = Hide if name starts with C or D\r\nFor full 'regular expression syntax' prefix with @")]
		public string ReinforcementNameFilter
		{
			get { return mReinforcementNameFilter.FilterString; }
			set
			{
				// Compares against the stored text so re-entering the same string raises nothing.
				// SetFilter hands the new text to the NameFilter, and the getter reads it back
				// from FilterString.
				if (mReinforcementNameFilter.FilterString != value)
				{
					mReinforcementNameFilter.SetFilter(value);
					OnFilterPropertyChanged("ReinforcementNameFilter", typeof(ReinforcementDummyObject));
				}
			}
		}

		[DisplayName("Shape"), Category("Reinforcement Details")]
		[Description("Displays the name of the reinforcement shape."), BooleanText("Shown", "Hidden")]
		public bool ShowReinforcementShape
		{
			get { return mShowReinforcementShape; }
			set
			{
				if (mShowReinforcementShape != value)
				{
					mShowReinforcementShape = value;
					OnFilterPropertyChanged("ShowReinforcementShape", null);
				}
			}
		}



		[DisplayName("Name"), Category("Boundary Details"), BooleanText("Shown", "Hidden")]
		[Description("Displays boundary names on each area.")]
		public bool ShowAreaName
		{
			get { return mShowAreaName; }
			set
			{
				if (mShowAreaName != value)
				{
					mShowAreaName = value;
					OnFilterPropertyChanged("ShowAreaName", typeof(Area));
				}
			}
		}

		[DisplayName("  Name Filter"), Category("Boundary Details")]
		[Description("Enter a list of names or prefix values to show only those items \r\nmatching the prefix. Examples:\r\n     A, B = Show if name starts with A or B\r\n     !C, D = Hide if name starts with C or D\r\nFor full 'regular expression syntax' prefix with @")]
		public string AreaNameFilter
		{
			get { return mAreaNameFilter.FilterString; }
			set
			{
				if (mAreaNameFilter.FilterString != value)
				{
					mAreaNameFilter.SetFilter(value);
					OnFilterPropertyChanged("AreaNameFilter", typeof(Area));
				}
			}
		}

		[DisplayName("Material"), Category("Boundary Details"), BooleanText("Shown", "Hidden")]
		[Description("Displays material information of concrete boundary elements.")]
		public bool ShowAreaMaterial
		{
			get { return mShowAreaMaterial; }
			set
			{
				if (mShowAreaMaterial != value)
				{
					mShowAreaMaterial = value;
					OnFilterPropertyChanged("ShowAreaMaterial", typeof(Area));
				}
			}
		}

		[DisplayName("Area"), Category("Boundary Details"), BooleanText("Shown", "Hidden")]
		[Description("Displays labels showing the surface area of each area.")]
		public bool ShowAreaArea
		{
			get { return mShowAreaArea; }
			set
			{
				if (mShowAreaArea != value)
				{
					mShowAreaArea = value;
					OnFilterPropertyChanged("ShowAreaArea", typeof(Area));
				}
			}
		}

		[Description("Shows area vertex names."), BooleanText("Yes", "No")]
		[DisplayName("  Names"), Category("Vertex Details")]
		public bool ShowAreaVertexNames
		{
			get { return mShowAreaVertexNames; }
			set
			{
				if (mShowAreaVertexNames != value)
				{
					mShowAreaVertexNames = value;
					OnFilterPropertyChanged("ShowAreaVertexNames", typeof(AreaShrinkDummyObject));
				}
			}
		}

		[Description("Draws boundaries slightly smaller so that you can see all sides of \r\nthe area.  This may help you to see holes in the mesh more easily, or to work with vertices without selecting areas."), BooleanText("Yes", "No")]
		[DisplayName("Shrink"), Category("Boundary Details")]
		public bool ShowAreaShrink
		{
			get { return mShowAreaShrink; }
			set
			{
				if (mShowAreaShrink != value)
				{
					mShowAreaShrink = value;
					OnFilterPropertyChanged("ShowAreaShrink", typeof(Area));
				}
			}
		}

		[Category("Boundary Details"), Description("The count of evenly spaced internal points along each side that may be snapped to."), DisplayName("Snap Points")]
		[Core.Utility.Reflection.Units(ETUnit.UNITLESS_UNIT, ETUnitRange.SPECIFIED_RANGE, 0, 10)]
		public double AreaSnapPoints
		{
			get { return mAreaSnaps; }
			set
			{
				// The double from the grid is truncated toward zero before comparing. So 3.7
				// stores 3, and when 3 is already stored, entering 3.2 changes nothing and raises
				// no change.
				if (mAreaSnaps != (int)value)
				{
					mAreaSnaps = (int)value;
					OnFilterPropertyChanged("AreaSnapPoints", typeof(Area));
				}
			}
		}



		[Description("Draws area vertices."), BooleanText("Yes", "No")]
		[DisplayName("Vertices"), Category("Show or Hide")]
		public bool ShowAreaVertices
		{
			get { return mShowAreaVertices; }
			set
			{
				if (mShowAreaVertices != value)
				{
					mShowAreaVertices = value;
					OnFilterPropertyChanged("ShowAreaVertices", typeof(Area));
				}
			}
		}


		[Description("Displays the mesh used for analysis."), BooleanText("Shown", "Hidden")]
		[DisplayName("Mesh")]
		[Category("Show or Hide")]
		public bool ShowMesh
		{
			get { return mShowMesh; }
			set
			{
				if (mShowMesh != value)
				{
					mShowMesh = value;
					OnFilterPropertyChanged("ShowMesh", typeof(ShowMeshObject));
				}
			}
		}


		[Description("Controls whether or not load magnitudes are shown along with \r\nthe load arrows in the Model view.  By turning this option off, you can unclutter a view, \r\nwhile still being able to select and edit the load graphically."), BooleanText("Yes", "No")]
		[DisplayName("Show Values")]
		[Category("Load Details")]
		public bool ShowLoadValues
		{
			get { return mShowLoadValues; }
			set
			{
				if (mShowLoadValues != value)
				{
					mShowLoadValues = value;
					OnFilterPropertyChanged("ShowLoadValues", typeof(Load));
				}
			}
		}
	

	

	#endregion

		#region Non-Settable Properties

		[Browsable(false)]
		public DrawMode DrawMode
		{
			get { return mDrawMode; }
			set
			{
				if (mDrawMode != value)
				{
					mDrawMode = value;
					// Hidden from the grid but still saved and loaded with the other fields.
					OnFilterPropertyChanged("DrawMode", null);

				}
			}
		}
		#endregion

		#region Change Events

		///<inheritdoc/>
		public void OnChange(ConcreteSection.Data.Change change)
		{
			// With no open project the list is emptied but the stored ID is kept. A later Project
			// or Data change can then re-select that case if it still exists.
			if (Controller.IsProjectOpen)
			{
				// Only Project and Data changes rebuild the list; any other change type leaves it
				// as it is.
				switch (change.Type)
				{
					case ConcreteSection.Data.ChangeType.Project:
					case ConcreteSection.Data.ChangeType.Data:
						{
							// Two passes keep project order within each group: cases A (empty), B,
							// C (empty), D become B, D, A, C.
							mServiceCases.Clear();
							foreach (var s in Controller.Project.ServiceCases)
							{
								if (!s.IsEmpty) { mServiceCases.Add(s); }
							}

							foreach (var s in Controller.Project.ServiceCases)
							{
								if (s.IsEmpty) { mServiceCases.Add(s); }
							}


							// Re-selects by ID. If the stored case is gone, it falls back to the
							// first entry, which is a non-empty case whenever one exists, or to -2
							// when there are no cases. No change is raised for this switch.
							ServiceCase vVisibleCase = mServiceCases.FirstOrDefault((c) => { return c != null && c.ID == mVisibleServiceCase; });
							if (vVisibleCase == null)
							{
								mVisibleServiceCase = -2;
								vVisibleCase = mServiceCases.FirstOrDefault();
								if (vVisibleCase != null)
								{
									mVisibleServiceCase = vVisibleCase.ID;
								}
							}
							break;
						}
				}
			}
			else
			{
				mServiceCases.Clear();
			}
		}
		#endregion

		#region Visible Case

		[Browsable(false)]
		public ObservableCollection<ServiceCase> VisibleLoadCaseOptions { get { return mServiceCases; } }

		[Browsable(false)]
		public ServiceCase VisibleServiceCase
		{
			// Looked up by ID on every read, so it returns null when the ID is -2 or names a case
			// no longer listed.
			get { return mServiceCases.FirstOrDefault((c) => { return c != null && c.ID == mVisibleServiceCase; }); }
			set
			{
				// Null, a case outside the list, or the case already shown are ignored without
				// notification.
				if (value != null && mServiceCases.Contains(value) && mVisibleServiceCase != value.ID)
				{
					mVisibleServiceCase = value.ID;
					OnFilterPropertyChanged("VisibleServiceCase", typeof(Load));
				}
			}
		}

		/// <summary>The visible service case by name, for the filter's drop-down; an unknown name is ignored.</summary>
		[DisplayName("Service Case"), Category("Show or Hide"), StringComboBox]
		[Description("The service case whose loads the Model view shows.")]
		public string VisibleServiceCaseName
		{
			get { return VisibleServiceCase?.Name ?? ""; }
			// An unknown name yields null, which the setter above ignores. With duplicate names
			// the first match in list order wins, so a non-empty case beats an empty one.
			set { VisibleServiceCase = mServiceCases.FirstOrDefault((c) => { return c != null && c.Name == value; }); }
		}
		#endregion

		#region Read/Write

		/// <inheritdoc/>
		public override void Write(BinaryWriter stream)
		{
			// The same marker is written first and last. Read checks the leading one and calls
			// DoubleCheckVersion after its last field, so any field added here must be read at the
			// same position there.
			stream.Write(20180521); ///< VAModelFilter

			// Base state goes before this class's fields, matching the order in Read.
			base.Write(stream);

			stream.Write(mShowReinforcement);
			stream.Write(mShowReinforcementName);
			stream.Write(mShowReinforcementShape);

			stream.Write(mShowColumnLines);
			stream.Write(mShowDimensionLines);

			stream.Write(mShowAreas);
			stream.Write(mShowAreaName);
			stream.Write(mShowAreaMaterial);
			stream.Write(mShowAreaArea);
			stream.Write(mShowAreaShrink);
			stream.Write(mShowAreaVertices);
			stream.Write(mShowAreaVertexNames);

			stream.Write(mShowMesh);

			stream.Write(mShowLoads);
			stream.Write(mShowLoadValues);

			stream.Write(mAreaSnaps);

			// Saved as an ID; OnChange re-resolves it against the project's cases.
			stream.Write(mVisibleServiceCase);
			stream.Write((int)mDrawMode);

			mReinforcementNameFilter.Write(stream);
			mAreaNameFilter.Write(stream);

			stream.Write(20180521); ///< VAModelFilter
		}

		/// <inheritdoc/>
		public override void Read(BinaryReader stream)
		{
			// vVersion is the marker found in the stream, and the branches below use it to handle
			// older layouts.
			int vVersion = ReadFile.CheckVersion(stream, "VAModelFilter", 20180521);

			base.Read(stream);

			mShowReinforcement = stream.ReadBoolean();
			mShowReinforcementName = stream.ReadBoolean();
			mShowReinforcementShape = stream.ReadBoolean();


			mShowColumnLines = stream.ReadBoolean();
			mShowDimensionLines = stream.ReadBoolean();
			// Streams older than 20171024 hold three more flags after the dimension-line flag.
			// They are read and discarded so later fields stay aligned.
			if (vVersion < 20171024)
			{
				stream.ReadBoolean(); ///< mShowColumnLabels
				stream.ReadBoolean(); ///< mShowColumnDimensions
				stream.ReadBoolean(); ///< mShowColumnDirection
			}



			mShowAreas = stream.ReadBoolean();
			mShowAreaName = stream.ReadBoolean();
			mShowAreaMaterial = stream.ReadBoolean();
			mShowAreaArea = stream.ReadBoolean();
			mShowAreaShrink = stream.ReadBoolean();
			mShowAreaVertices = stream.ReadBoolean();
			mShowAreaVertexNames = stream.ReadBoolean();

			mShowMesh = stream.ReadBoolean();

			mShowLoads = stream.ReadBoolean();
			mShowLoadValues = stream.ReadBoolean();

			mAreaSnaps = stream.ReadInt32();
			// Clamped to 0..10, the range the Units attribute gives AreaSnapPoints: a stored 15
			// becomes 10 and -1 becomes 0.
			if (mAreaSnaps < 0) { mAreaSnaps = 0; }
			else if (mAreaSnaps > 10) { mAreaSnaps = 10; }

			mVisibleServiceCase = stream.ReadInt32();
			// No range check is made, so any stored integer becomes a DrawMode value, named or
			// not.
			mDrawMode = (DrawMode)stream.ReadInt32();

			// Streams older than 20180521 carry no name filters, so both keep whatever they held
			// before Read.
			if (vVersion >= 20180521)
			{
				mReinforcementNameFilter.Read(stream);
				mAreaNameFilter.Read(stream);
			}

			ReadFile.DoubleCheckVersion(stream, vVersion);

			// Fields were set directly, bypassing the setters, so no per-property
			// OnFilterPropertyChanged runs. This single notification follows the whole load
			// instead.
			OnPropertyChanged("");
		}
		#endregion

		#region Hide and Show

		/// <summary>Controls visibility of ShowFilters.</summary>
		/// <inheritdoc/>
		public override bool Visible(string propertyName, string categoryName)
		{
			if (Controller.IsProjectOpen)
			{
				// Properties in this category need at least one reinforcement and reinforcement
				// shown.
				if (categoryName == "Point Support Details")
				{
					return Controller.Project.Reinforcement.Count() > 0 && mShowReinforcement;
				}

				// The mesh option appears only when some area has AutoMeshPlates set.
				if (propertyName == "ShowMesh") {
					return Controller.Project.Areas.Any(a => a.AutoMeshPlates);
				}

				if (propertyName == "ShowAreaVertices")
				{
					return Controller.Project.Model.Vertices.Count() > 0;
				}

				// Follows ShowAreaVertices's current value, so hiding vertices also hides the
				// vertex-names option. This check comes before the Boundary Details rule, which
				// therefore does not apply to it.
				if (propertyName == "ShowAreaVertexNames")
				{
					return ShowAreaVertices;
				}

				if (categoryName == "Boundary Details")
				{
					// Material is hidden when no area auto-meshes. Every other property in this
					// category needs at least one area and areas shown.
					if (!Controller.Project.Areas.Any(a => a.AutoMeshPlates) && propertyName == "ShowAreaMaterial") { return false; }
					return Controller.Project.Areas.Count() > 0 && mShowAreas;
				}

				if (categoryName == "Load Details")
				{
					// When the checks pass, Load Details does not return true here but falls
					// through to the per-name rules below.
					if (VisibleServiceCase == null || VisibleServiceCase.IsEmpty || !mShowLoads || GraphicsViewport.ActiveViewType != CSGraphicMode.Model) { return false; }
				}
				else if (categoryName == "Drawing")
				{
					return GraphicsViewport.ActiveViewType == CSGraphicMode.Model;
				}

				// The loads toggle only appears in the Model view.
				if (propertyName == "ShowLoads" && GraphicsViewport.ActiveViewType != CSGraphicMode.Model)
				{
					return false;
				}

				// Trace: ShowLoadValues in the Model view, with loads shown and a non-empty
				// visible case, passes the category check, breaks out of the switch and returns
				// true below. With an empty case it returns false.
				switch (propertyName)
				{
					case "ShowReinforcement": { return Controller.Project.Reinforcement.Count() > 0; }
					case "ShowNodes": { return false; }
					case "ShowAreas": { return Controller.Project.Areas.Count() > 0; }
					case "ShowLoads":
					case "ShowLoadValues":
						{
							if (VisibleServiceCase == null) { return false; }
							break;
						}
					case "ShowColumnLines": { return false; }
					default:
						{
							// Names not listed above defer to BaseFilter.
							return base.Visible(propertyName, categoryName);
						}
				}

				// Only ShowLoads and ShowLoadValues get here, and only after the switch found
				// VisibleServiceCase non-null.
				if (VisibleServiceCase.IsEmpty) { return false; }
				if (propertyName == "ShowLoads") { return true; }
				if (propertyName == "ShowLoadValues") { return true; }
				return false;
			}
			else
			{
				return false;
			}
		}

		/// <summary>
		/// Data that is not a load is never case-visible. In the Model view a load counts when its
		/// parent is the shown service case. In the Results view it counts when the visible result
		/// case depends on that parent, and in any other view it does not count.
		/// </summary>
		private bool isCaseVisible(BaseData dataObj)
		{
			Load vLoad = dataObj as Load;
			if (vLoad == null) { return false; }
			if (GraphicsViewport.ActiveViewType == CSGraphicMode.Model)
			{
				return vLoad.Parent == VisibleServiceCase;
			}
			else if (GraphicsViewport.ActiveViewType == CSGraphicMode.Results)
			{
				ResultCase vCase = ResultFilter.Filter.VisibleResultCase;
				return vCase != null && vCase.DependsOn(vLoad.Parent);
			}
			return false;
		}

		/// <inheritdoc/>
		public override bool CategoryStartsExpanded(string categoryName)
		{
			// These four categories start collapsed; all others follow BaseFilter.
			if (categoryName == "Reinforcement Details") { return false; }
			if (categoryName == "Load Point Details") { return false; }
			if (categoryName == "Boundary Details") { return false; }
			if (categoryName == "Load Details") { return false; }
			return base.CategoryStartsExpanded(categoryName);
		}

		/// <inheritdoc/>
		public override IReadOnlyList<string> StringDropDownOptions(string propertyName)
		{
			// Offers every project case name in project order, empty cases included, rather than
			// the reordered VisibleLoadCaseOptions. Other properties, or a closed project, get an
			// empty list.
			if (Controller.IsProjectOpen && propertyName == "VisibleServiceCaseName") { return Controller.Project.ServiceCases.Select(s => s.Name).ToList(); }
			return new List<string>();//default to an empty list
		}
		#endregion

		#region FilterData

		///<inheritdoc/>
		public override bool PassesNameFilter(IBaseData data)
		{
			// Reinforcement and areas are checked against their own NameFilter; every other kind
			// of data passes.
			if (data is Reinforcement)
			{
				return mReinforcementNameFilter.IsMatch(data.Name);
			}
			else if (data is Area)
			{
				return mAreaNameFilter.IsMatch(data.Name);
			}
			return true;
		}
		#endregion
	}

	/// <summary>Triggers changes to the concrete section display.</summary>
	public class FilterChange : Change
	{
		/// <summary>
		/// Name of the filter property that changed.
		/// </summary>
		public readonly string ChangedProperty;

		/// <summary>
		/// Object type passed with the changed property.
		/// </summary>
		public readonly Type ObjectType;

		/// <summary>Initializes a new instance.</summary>
		public FilterChange(string property, Type objectType) : base(ChangeType.Window)
		{
			ChangedProperty = property;
			ObjectType = objectType;
		}
	}

}
