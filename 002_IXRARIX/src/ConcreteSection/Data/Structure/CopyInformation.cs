/*
 * Holds the settings for copying objects or loads in a concrete section model and exposes them to
 * a property-grid style editor through UIObject overrides. CopyInformation's constructor looks at
 * the selected model objects, loads, areas and service cases and decides which copy modes to
 * offer. It then answers visibility, read-only, enum-text and dialog requests by property name.
 * For model copies it owns one RectangularPattern, CircularPattern, MirrorPattern and
 * LinearPattern each, shows only the one that Method selects, and its IsValid defers to that
 * pattern. Each IsValid returns a user-facing message when the settings cannot be used, and null
 * when they pass.
 */
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.Data;
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Linq;

namespace IXRARIX.ConcreteSection.Data.Structure
{
	/// <summary>
	/// The constructor enumerates model, loads, areas and cases directly, so all four must be
	/// non-null; the null tests on loads and model only feed the two flags.
	/// </summary>
	public class CopyInformation : UIObject
	{
		/// <summary>
		/// Nothing is never added to the option map by the constructor; Visible treats it as
		/// neither a model nor a loads mode, and IsValid returns null for it.
		/// </summary>
		public enum WhatToCopy
		{
			ModelOnly,
			ModelAndSelectedLoads,
			ModelAndAllRelatedLoads,
			LoadsToOtherObjects,
			LoadsToOtherCases,
			Nothing
		}

		/// <summary>
		/// When the constructor sets no mode, this keeps the enum default, ModelOnly.
		/// </summary>
		private WhatToCopy mWhat;
		/// <summary>
		/// Maps display text to WhatToCopy. Because the field is static, every instance shares it,
		/// and each constructor call replaces it with the options of the newest instance.
		/// </summary>
		private static Dictionary<String, Enum> mCopyWhatMap = null;

		/// <summary>
		/// Supplies the selection dialog that UserSelect forwards to.
		/// </summary>
		private IGenerateCopiesControl mControl;
		private RectangularPattern mRectangularPattern;
		private CircularPattern mCircularPattern;
		private MirrorPattern mMirrorPattern;
		private LinearPattern mLinearPattern;

		/// <summary>
		/// The steps run in this order: flags, patterns, selected areas, the case pool with the
		/// selected loads' own cases removed, the mode list built from that pool, and last the
		/// default spacings from the model's extent.
		/// </summary>
		public CopyInformation(IGenerateCopiesControl control, IEnumerable<StructureObject> model, IEnumerable<Load> loads, IReadOnlyList<Area> areas, IReadOnlyList<ServiceCase> cases, IReadOnlyList<NamedPoint> namedPoints, bool loadsToOtherObjects)
		{
			mControl = control;

			// These flags decide which modes are listed; mHaveModelObjects also makes What
			// read-only when it is false.
			mHaveSelectedLoads = (loads != null && loads.Count() > 0);
			mHaveModelObjects = (model != null && model.Count() > 0);

			mRectangularPattern = new RectangularPattern();
			mCircularPattern = new CircularPattern(namedPoints);
			mMirrorPattern = new MirrorPattern(namedPoints);
			mLinearPattern = new LinearPattern();

            mCopyWhatMap = null;

			mLoadCases = new List<ServiceCase>();
			mAreas = new List<Area>();
			// Only areas that are already selected start as targets; mAllAreas below keeps the
			// full list for the Areas dialog.
			foreach (var a in areas)
			{
				if (a.IsSelected)
				{
					mAreas.Add(a);
                }
			}
			mLoads = loads.ToList();

			mLoadMultiply = 1.0;

			mAllAreas = areas.ToList();
            mAllLoadCases = cases.ToList();

            // Every case that owns a selected load leaves the pool. Example: loads in D, with
            // cases D, L and W, leave L and W as the only cases the ServiceCases dialog offers.
            foreach (var l in loads)
            {
                if (mAllLoadCases.Contains(l.Parent))
                    mAllLoadCases.Remove(l.Parent);
            }
            
            // Copying loads to other cases needs at least one remaining case and at least one
            // selected load.
            bool canCopyToOtherCases = (mAllLoadCases.Count > 0 && (loads.Count() > 0));
			bool haveLoads = false;
			// haveLoads is set by the first remaining case that is not empty, and it unlocks the
			// all-related-loads mode.
			foreach (var c in mAllLoadCases)
			{
				if (!c.IsEmpty)
				{
					haveLoads = true;
					break;
				}
            }
			bool anyLoads = false;


			mCopyWhatMap = new Dictionary<string, Enum>();
			// With model objects present, ModelOnly is always listed and becomes the starting
			// mode; each load-related entry is added only when its own condition holds.
			if (mHaveModelObjects)
			{
				mCopyWhatMap.Add("Copy model objects only.", WhatToCopy.ModelOnly);
				if (mHaveSelectedLoads)
                {
					mCopyWhatMap.Add("Copy model objects and selected loads.", WhatToCopy.ModelAndSelectedLoads);
				}
				if (haveLoads)
				{
					mCopyWhatMap.Add("Copy model objects and all related loads", WhatToCopy.ModelAndAllRelatedLoads);
				}
				if (anyLoads)
				{
					mCopyWhatMap.Add("Copy loads only: to other objects", WhatToCopy.LoadsToOtherObjects);
					mCopyWhatMap.Add("Copy loads only: to other cases", WhatToCopy.LoadsToOtherCases);
				}
				mWhat = WhatToCopy.ModelOnly;
			}
			else
			{
				// With no model objects, at most one loads-only mode is listed and chosen,
				// depending on loadsToOtherObjects; if neither condition holds, the map stays
				// empty and mWhat keeps its default.
				if (anyLoads && loadsToOtherObjects)
				{
					mCopyWhatMap.Add("Copy loads only: to other objects", WhatToCopy.LoadsToOtherObjects);
					mWhat = WhatToCopy.LoadsToOtherObjects;
				}
				if (canCopyToOtherCases && !loadsToOtherObjects)
				{
					mCopyWhatMap.Add("Copy loads only: to other cases", WhatToCopy.LoadsToOtherCases);
					mWhat = WhatToCopy.LoadsToOtherCases;
				}
			}

			// The bounds start inverted so the first point sets both the minimum and the maximum.
			// Example: bars at x = 0 and x = 300 and an area corner at x = 150 give SpacingX =
			// 300.
			double maxX = Double.MinValue;
			double maxY = Double.MinValue;
			double minX = Double.MaxValue;
			double minY = Double.MaxValue;

			foreach (var s in model)
			{
				// Areas add each corner of their outside boundary and reinforcement adds its
				// single X/Y position; other object types leave the bounds alone.
				if (s is Area)
				{
					foreach (IPoint3D point in (s as Area).OutsideBoundary.CornerPoints)
					{
						maxX = Math.Max(maxX, point.X);
						maxY = Math.Max(maxY, point.Y);
						minX = Math.Min(minX, point.X);
						minY = Math.Min(minY, point.Y);
					}
					continue;
				}
				else if (s is Reinforcement)
				{
					Reinforcement r = s as Reinforcement;
					maxX = Math.Max(maxX, r.X);
					maxY = Math.Max(maxY, r.Y);
					minX = Math.Min(minX, r.X);
					minY = Math.Min(minY, r.Y);
				}
			}

			// default to the largest x/y spacing of all objects
			RectangularPattern.SpacingX = maxX - minX;
			RectangularPattern.SpacingY = maxY - minY;
			LinearPattern.SpacingX = maxX - minX;
			LinearPattern.SpacingY = maxY - minY;
		}

		/// <summary>
		/// Selects which pattern object is shown and validated; mMethod starts at
		/// RectangularPattern, the first member.
		/// </summary>
		public enum CopyMethod
		{
			RectangularPattern,
			CircularPattern,
			MirrorCopy,
			LinearPattern
		}

		#region For Control Loads To...

		/// <summary>
		/// Factor for copied loads; it starts at 1 and is put back to 1 whenever What leaves the
		/// loads-only modes.
		/// </summary>
		private double mLoadMultiply;
		/// <summary>
		/// Target cases start empty and are filled only through the ServiceCases dialog.
		/// </summary>
		private List<ServiceCase> mLoadCases;
		private List<Area> mAreas;
		/// <summary>
		/// The pool of cases offered as targets: all cases minus those that hold a selected load.
		/// </summary>
		private List<ServiceCase> mAllLoadCases;
		private List<Area> mAllAreas;
		/// <summary>
		/// List of the selected loads; IsValid requires it to be non-empty when copying to cases.
		/// </summary>
		private List<Load> mLoads;
		bool mHaveSelectedLoads;
        bool mHaveModelObjects;

		#endregion

		private CopyMethod mMethod;

		#region Properties
		[Category("Copy"),
		Description("Choose what you would like to copy."),
		DisplayName("Copy What")]
		public WhatToCopy What
		{
			get
			{
				return mWhat;
			}
			set
			{
				if (mWhat != value)
				{
					mWhat = value;
					// Example: a multiplier of 1.5 set in LoadsToOtherCases becomes 1.0 after a
					// switch to ModelOnly, and it stays 1.0 if the user switches back.
					if (mWhat != WhatToCopy.LoadsToOtherCases && mWhat != WhatToCopy.LoadsToOtherObjects)
					{
						mLoadMultiply = 1.0;
					}
				}
			}
		}

		[Category("Model Objects"),
		Description("Choose what pattern you would like to use to copy the selected model objects."),
		DisplayName("Copy Method")]
		public CopyMethod Method
		{
			get
			{
				return mMethod;
			}
			set
			{
				if (mMethod != value)
				{
					mMethod = value;
				}
			}
		}

		/// <summary>
		/// The Units attribute marks the value unitless with a non-zero range; the setter itself
		/// stores any value.
		/// </summary>
		[Category("Loads"), 
		Description("Factor to multiply all loads by as they are copied"),
		DisplayName("Load Mulitplier"), 
		Units(ETUnit.UNITLESS_UNIT, ETUnitRange.NOT_ZERO_VALUE)]
		public double LoadMultiplier
		{
			get
			{
				return mLoadMultiply;
			}
			set
			{
				mLoadMultiply = value;
			}
		}

		[Category("Loads"),
		Description("Selected the service cases which selected loads will be copied to."),
		DisplayName("Copy to Cases"),
		DialogControl()]
		public string ServiceCases
		{
			get
			{
				// Summary text for the grid: "None." when there are no targets, a comma-separated
				// list of names for fewer than 10, and otherwise a count. Example: L and W give
				// "L, W"; 12 cases give "12 cases.".
				if (mLoadCases == null
					|| mLoadCases.Count == 0)
				{
					return "None.";
				}
				else if (mLoadCases.Count < 10)
				{
					String cases = mLoadCases[0].Name;
					for (int i = 1; i < mLoadCases.Count; i++)
					{
						cases += ", " + mLoadCases[i].Name;
					}
					return cases;
				}
				else
				{
					return mLoadCases.Count().ToString() + " cases.";
				}
			}
		}

		/// <summary>
		/// Returns the list field itself, so changes made by the caller show up in ServiceCases and
		/// IsValid.
		/// </summary>
		public List<ServiceCase> CopyToCases()
		{
			return mLoadCases;
		}

		[Category("Loads"),
		Description("Selected the areas which selected loads will be copied to."),
		DisplayName("Copy to Areas"),
		DialogControl()]
		public string Areas
		{
			get
			{
				if (mAreas == null
					|| mAreas.Count == 0)
				{
					return "None.";
				}
				else if (mAreas.Count < 10)
				{
					String areas = mAreas[0].Name;
					for (int i = 1; i < mAreas.Count; i++)
					{
						areas += ", " + mAreas[i].Name;
					}
					return areas;
				}
				else
				{
					return mAreas.Count().ToString() + " areas.";
				}
			}
		}

		/// <summary>
		/// Returns the list field itself, the same list the Areas summary and dialog use.
		/// </summary>
		public List<Area> CopyToAreas()
		{
			return mAreas;
		}

		/// <summary>
		/// Each pattern is created once in the constructor and exposed without a setter, so the
		/// grid edits its properties in place.
		/// </summary>
		public RectangularPattern RectangularPattern
		{
			get
			{
				return mRectangularPattern;
			}
		}

		public CircularPattern CircularPattern
		{
			get
			{
				return mCircularPattern;
			}
		}

		public MirrorPattern MirrorPattern
		{
			get
			{
				return mMirrorPattern;
			}
		}

		public LinearPattern LinearPattern
		{
			get
			{
				return mLinearPattern;
			}
		}
		#endregion

		#region Generate User Interface Support Methods

		/// <summary>
		/// With no model objects the map holds at most one loads-only mode, so there is nothing to
		/// choose between.
		/// </summary>
		public override bool IsPropertyReadOnly(string propertyName)
		{
			if (propertyName == "What"
				&& !mHaveModelObjects)
				return true;

			return base.IsPropertyReadOnly(propertyName);
		}

		public override bool Visible(string propertyName, string categoryName)
		{
			// What is shown only when there is a real choice, that is, at least two options.
			if (propertyName == "What")
			{
				return mCopyWhatMap.Count() > 1;
			}

			// toModel and toLoads never both hold; when the mode is Nothing both are false and
			// every dependent property below is hidden.
			var toModel = (What == WhatToCopy.ModelAndAllRelatedLoads
				|| What == WhatToCopy.ModelAndSelectedLoads
				|| What == WhatToCopy.ModelOnly);
			var toLoads = (What == WhatToCopy.LoadsToOtherCases
				|| What == WhatToCopy.LoadsToOtherObjects);

			// Only the pattern that matches Method is shown, so a model copy has one pattern
			// editor visible at a time.
			if (propertyName == "Method")
			{
				return toModel;
			}
			else if (propertyName == "RectangularPattern")
			{
				return toModel && mMethod == CopyMethod.RectangularPattern;
			}
			else if (propertyName == "CircularPattern")
			{
				return toModel && mMethod == CopyMethod.CircularPattern;
			}
			else if (propertyName == "MirrorPattern")
			{
				return toModel && mMethod == CopyMethod.MirrorCopy;
			}
			else if (propertyName == "LinearPattern")
			{
				return toModel && mMethod == CopyMethod.LinearPattern;
			}
			else if (propertyName == "LoadMultiplier")
			{
				return toLoads;
			}
			else if (propertyName == "ServiceCases")
			{
				// Target cases need the loads-to-cases mode and a non-empty pool.
				return toLoads && mWhat == WhatToCopy.LoadsToOtherCases && mAllLoadCases.Count > 0;
			}
			else if (propertyName == "Areas")
			{
				// Areas is hidden in every mode.
				return false;
			}

			return base.Visible(propertyName, categoryName);
		}

		/// <summary>
		/// What gets the option list built for this construction; Method gets the fixed four-entry
		/// map.
		/// </summary>
		public override IReadOnlyDictionary<String, Enum> EnumConverter(String propertyName)
		{
			if (propertyName == "Method")
				return mCopyMethodMap;
			else if (propertyName == "What")
				return mCopyWhatMap;

			return base.EnumConverter(propertyName);
		}

		public override void ShowDialog(String propertyName)
		{
			// The current targets are passed as names. UserSelect may rewrite that list, and only
			// on a true return are the targets rebuilt by looking each name up in the pool.
			if (propertyName == "ServiceCases")
			{
				List<String> names = new List<string>();
				foreach (var c in mLoadCases)
				{
					names.Add(c.Name);
				}

				if (UserSelect(mAllLoadCases, names, "Service Cases"))
				{
					// Clearing happens only after the dialog confirms, so a false return keeps the
					// previous targets.
					mLoadCases.Clear();
					foreach (var name in names)
					{
						// First takes the earliest case with that name, so each returned name must
						// match a pool entry; among duplicate names the first one wins.
						var c = mAllLoadCases.First(d => d.Name == name);
						if (c != null)
						{
							mLoadCases.Add(c);
						}
                    }
				}
			}
			else if (propertyName == "Areas")
			{
				List<String> names = new List<string>();
				foreach (var a in mAreas)
				{
					names.Add(a.Name);
				}

				if (UserSelect(mAllAreas, names, "Areas"))
				{
					mAreas.Clear();
					foreach (var name in names)
					{
						var a = mAllAreas.First(d => d.Name == name);
						if (a != null)
						{
							mAreas.Add(a);
						}
					}
				}
			}
		}
		#endregion

		#region Internal Use Only
		/// <summary>
		/// Both dialogs go through the control passed to the constructor.
		/// </summary>
		private bool UserSelect(IReadOnlyList<Object> fullList, List<String> selectionList, String listName)
		{
			return mControl.UserSelect(fullList, selectionList, listName);
		}
		#endregion

		#region IMethodInformation
		/// <summary>
		/// Fixed display text for each CopyMethod, shared by every instance.
		/// </summary>
		static private Dictionary<String, Enum> mCopyMethodMap = new Dictionary<String, Enum>
		{
			{ "Use a rectangular pattern", CopyMethod.RectangularPattern },
			{ "Use a circular pattern", CopyMethod.CircularPattern },
			{ "Make a mirror copy", CopyMethod.MirrorCopy },
			{ "Use a linear pattern", CopyMethod.LinearPattern }

		};

		/// <summary>
		/// The text returned describes the first problem found.
		/// </summary>
		public string IsValid()
		{
			switch (mWhat)
			{
				case WhatToCopy.ModelOnly:
				case WhatToCopy.ModelAndSelectedLoads:
				case WhatToCopy.ModelAndAllRelatedLoads:
					// Model modes are checked only through the chosen pattern; the settings in the
					// other patterns are not looked at.
					switch (mMethod)
					{
						case CopyMethod.RectangularPattern:
							return mRectangularPattern.IsValid();
						case CopyMethod.CircularPattern:
							return mCircularPattern.IsValid();
						case CopyMethod.MirrorCopy:
							return mMirrorPattern.IsValid();
						case CopyMethod.LinearPattern:
							return mLinearPattern.IsValid();
						default:
							break;
					}
					break;
				case WhatToCopy.LoadsToOtherCases:
					// Targets are checked before loads, so when neither is present the message
					// about cases is the one shown.
					if (mLoadCases.Count < 1)
					{
						return "No load cases have been selected to copy loads to.";
					}
					else if (mLoads.Count < 1)
					{
						return "There are no loads to copy.";
					}
					break;
				case WhatToCopy.LoadsToOtherObjects:
					return "No model objects have been selected to copy loads to.";
				default:
					break;
			}
			return null;
		}
		#endregion
	}

	/// <summary>
	/// Grid copy settings: a copy count and an offset for each global direction. Both counts start
	/// at 0, so IsValid fails until one is set.
	/// </summary>
	public class RectangularPattern : UIObject
	{
		public RectangularPattern()
		{
			mCopiesX = 0;
			mCopiesY = 0;
			mSpacingX = 0;
			mSpacingY = 0;

			mSpacingY = 0;
		}

		#region Data Items
		private int mCopiesX;
		private int mCopiesY;
		private double mSpacingX;
		private double mSpacingY;
		#endregion

		#region Properties
		[Category("Rectangular Copy"),
		DisplayName("Copies in X"),
		Description("The number of copies to make in the global X direction.")]
		public int CopiesX
		{
			get
			{
				return mCopiesX;
			}
			set
			{
				if (mCopiesX != value)
				{
					mCopiesX = value;
				}
			}
		}

		[Category("Rectangular Copy"),
		DisplayName("Copies in Y"),
		Description("The number of copies to make in the global Y direction.")]
		public int CopiesY
		{
			get
			{
				return mCopiesY;
			}
			set
			{
				if (mCopiesY != value)
				{
					mCopiesY = value;
				}
			}
		}


		[Category("Rectangular Copy"), 
		DisplayName("Spacing in X"),
		Description("The spacing between each copy in the global X direction"), 
		Units(ETUnit.LENGTH_SMALL_UNIT)]
		public double SpacingX
		{
			get
			{
				return mSpacingX;
			}
			set
			{
				if (!DoubleUtility.Equals(mSpacingX, value))
				{
					mSpacingX = value;
				}
			}
		}

		[Category("Rectangular Copy"), 
		DisplayName("Spacing in Y"),
		Description("The spacing between each copy in the global Y direction"), 
		Units(ETUnit.LENGTH_SMALL_UNIT)]
		public double SpacingY
		{
			get
			{
				return mSpacingY;
			}
			set
			{
				if (!DoubleUtility.Equals(mSpacingY, value))
				{
					mSpacingY = value;
				}
			}
		}
		#endregion

		#region IMethodInformation
		public string IsValid()
		{
			// The sum lets copies go in one direction only. Example: CopiesX 3 with CopiesY 0
			// passes here and then needs SpacingX outside the 1e-3 zero tolerance, so 0.0005 is
			// rejected.
			if (mCopiesX + mCopiesY < 1)
			{
				return "Please specify at least one copy to make.";
			}

			if (mCopiesX > 0 && DoubleUtility.IsZeroWithTolerance(mSpacingX, 1e-3))
			{
				return "Please specify a non-zero X spacing distance.";
			}

			if (mCopiesY > 0 && DoubleUtility.IsZeroWithTolerance(mSpacingY, 1e-3))
			{
				return "Please specify a non-zero Y spacing distance.";
			}

			return null;
		}
		#endregion

		#region UIObject Overrides
		/// <summary>
		/// A spacing is locked while its direction has no copies, in line with IsValid, which
		/// checks spacing only for directions that have copies.
		/// </summary>
		public override bool IsPropertyReadOnly(string propertyName)
		{
			if (propertyName == "SpacingX")
			{
				return mCopiesX <= 0;
			}
			if (propertyName == "SpacingY")
			{
				return mCopiesY <= 0;
			}
			return base.IsPropertyReadOnly(propertyName);
		}
		#endregion
	}

	/// <summary>
	/// Rotational copy settings about a chosen center point. The defaults are one copy over a full
	/// turn of 2π, with TypeOfAngle at TotalAngleOfRotation, the enum's first member.
	/// </summary>
	public class CircularPattern : UIObject
	{
		public CircularPattern(IReadOnlyList<NamedPoint> nodes)
		{
			mRotationAxis = Cartesian.Z;
			mCenterPoint = new PointSelection("Circular Copy", "Center", nodes);
			mCopies = 1;
			mAngle = Math.PI * 2;
		}

		#region Data Items
		private Cartesian mRotationAxis;
		private PointSelection mCenterPoint;
		private int mCopies;
		private AngleType mAngleType;
		private double mAngle;
		#endregion

		#region Properties
		[Category("Circular Copy"),
		DisplayName("Rotation Axis"),
		Description("The axis to rotate the copies about")]
		public Cartesian RotationAxis
		{
			get
			{
				return mRotationAxis;
			}
			set
			{
				if (mRotationAxis != value)
				{
					mRotationAxis = value;
				}
			}
		}

		/// <summary>
		/// Has no grid attributes; the PointSelection takes its category and label from the
		/// constructor arguments.
		/// </summary>
		public PointSelection CenterPoint
		{
			get
			{
				return mCenterPoint;
			}
		}

		[Category("Circular Copy"),
		DisplayName("Number of copies"),
		Description("The total number of copies to make.")]
		public int Copies
		{
			get
			{
				return mCopies;
			}
			set
			{
				if (mCopies != value)
				{
					mCopies = value;
				}
			}
		}

		[Category("Circular Copy"),
		DisplayName("Type of angle"),
		Description("Choose whether to enter the total angle or the angle spacing between copies.")]
		public AngleType TypeOfAngle
		{
			get
			{
				return mAngleType;
			}
			set
			{
				if (mAngleType != value)
				{
					mAngleType = value;
				}
			}
		}

		[Category("Circular Copy"),
		DisplayName("Angle"),
		Description("The incremental angle between copies or the total angle to be used."), 
		Units(ETUnit.ANGLE_UNIT)]
		public double Angle
		{
			get
			{
				return mAngle;
			}
			set
			{
				if (mAngle != value)
				{
					mAngle = value;
				}
			}
		}

		[Browsable(false)]
		public double IncrementAngle
		{
			get
			{
				// Turns the entered angle into a step per copy. Example: a total of 2π with 4
				// copies gives π/2 per copy. SpacingBetweenCopies returns the angle unchanged, and
				// so does a count below 1, which avoids dividing by zero or by a negative count.
				if (mAngleType == AngleType.SpacingBetweenCopies
					|| mCopies < 1)
				{
					return mAngle;
				}
				else
				{
					return mAngle/mCopies;
				}
			}
		}
		#endregion

		#region Property Constraining
		/// <summary>
		/// Only the Z axis is offered, matching the constructor default.
		/// </summary>
		static public Dictionary<String, Enum> mRotationAxisMap = new Dictionary<String, Enum>
		{
			{"Z Axis", Cartesian.Z }
		};

		#region Angles
		public enum AngleType
		{
			TotalAngleOfRotation,
			SpacingBetweenCopies
		}

		static public Dictionary<String, Enum> mAngleTypeMap = new Dictionary<String, Enum>()
		{
			{"Total angle of rotation", AngleType.TotalAngleOfRotation},
			{"Spacing between copies", AngleType.SpacingBetweenCopies}
		};
		#endregion

		public override IReadOnlyDictionary<String, Enum> EnumConverter(String propertyName)
		{
			if (propertyName == "RotationAxis")
			{
				return mRotationAxisMap;
			}
			else if (propertyName == "TypeOfAngle")
			{
				return mAngleTypeMap;
			}

			return base.EnumConverter(propertyName);
		}
		#endregion

		#region CustomMethodControl
		/// <summary>
		/// Checks run in the order center, copy count, then angle; an angle within 1e-2 of zero is
		/// rejected.
		/// </summary>
		public string IsValid()
		{
			if (mCenterPoint == null)
			{
				return "Please specify a good center point for circular generation.";
			}

			if (mCopies < 1)
			{
				return "Please specify a positive number of copies for circular generation.";
			}

			if (DoubleUtility.IsZeroWithTolerance(mAngle, 1e-2))
			{
				return "Please specify a nonzero angle for circular generation.";
			}

			return null;
		}
		#endregion
	}

	/// <summary>
	/// Mirror line settings: either a line along X or Y through AxisPoint, or a skewed line through
	/// Point1 and Point2, chosen by the NormalDirection text.
	/// </summary>
	public class MirrorPattern : UIObject
	{
		public MirrorPattern(IReadOnlyList<NamedPoint> nodes)
		{
			mNormal = new IXRARIX.Core.Geometry.Vector3D(IXRARIX.Core.Geometry.Vector3D.GlobalX);
			mPoint1 = new PointSelection("Mirror Copy", "Pt. 1:", nodes);
			mPoint2 = new PointSelection("Mirror Copy", "Pt. 2:", nodes);
			mAxisPoint = new PointSelection("Mirror Copy", "Axis Point: ", nodes);
		}

		#region Data Items
		/// <summary>
		/// Records which of the three line choices is active; Plane takes its geometry from the
		/// NormalDirection text and the points, not from this vector's components.
		/// </summary>
		private IXRARIX.Core.Geometry.Vector3D mNormal;
		private PointSelection mPoint1;
		private PointSelection mPoint2;
		private PointSelection mAxisPoint; // the point that the mirror line passes through if it is not skewed
		#endregion

		#region Properties
		[Category("Mirror Copy"),
		Description("The direction of the line you wish to mirror about."),
		DisplayName("Line Direction"),
		StringComboBox()]
		public string NormalDirection
		{
			get
			{
				// The lookup needs mNormal's direction to be PlusX, PlusY or Skewed; the default
				// global X vector maps to "X-Axis".
				return mDirectionNames[mNormal.Direction()];
			}
			set
			{
				if (NormalDirection != value)
				{
					// The value must be one of the three names from StringDropDownOptions, or the
					// dictionary lookup throws; Skewed moves the vector to the fixed off-axis
					// direction (0.5, 0.5, 0).
					if (mAxisMap[value] == VectorDirection.Skewed)
					{
						mNormal.MoveTo(new IXRARIX.Core.Geometry.Vector3D(0.5, 0.5, 0, true));
					}
					else
					{
						mNormal.MoveTo(mAxisMap[value]);
					}
				}
			}
		}

		[Category("Mirror Copy"),
		Description("A point that lies on the mirror line.")]
		public PointSelection AxisPoint
		{
			get
			{
				return mAxisPoint;
			}
		}

		[Category("Mirror Copy"),
		Description("A point that lies on the mirror line.")]
		public PointSelection Point1
		{
			get
			{
				return mPoint1;
			}
		}

		[Category("Mirror Copy"),
		Description("A point that lies in the specified mirror line.  For skewed lines, the 2 points cannot be the same.")]
		public PointSelection Point2
		{
			get
			{
				return mPoint2;
			}
		}
		#endregion

		#region Property Limiting

		static private Dictionary<VectorDirection, String> mDirectionNames = new Dictionary<VectorDirection,string>
		{
			{ VectorDirection.PlusX, "X-Axis" },
			{ VectorDirection.PlusY, "Y-Axis" },
			{ VectorDirection.Skewed, "Skewed" }
		};

		static private Dictionary<String, VectorDirection> mAxisMap = new Dictionary<String, VectorDirection>
		{
			{"X-Axis", VectorDirection.PlusX },
			{"Y-Axis", VectorDirection.PlusY },
			{"Skewed", VectorDirection.Skewed }
		};

		public override IReadOnlyList<string> StringDropDownOptions(string propertyName)
		{
			if (propertyName == "NormalDirection")
			{
				return mAxisMap.Keys.ToList();
			}

			return base.StringDropDownOptions(propertyName);
		}

		public override bool Visible(string propertyName, string categoryName)
		{
			// Point1 and Point2 are shown only for a skewed line, and AxisPoint only for a line
			// along X or Y.
			if (propertyName == "Point2" || propertyName == "Point3" || propertyName == "Point1")
			{
				return NormalDirection == "Skewed";
			}

			if (propertyName == "AxisPoint")
			{
				return NormalDirection != "Skewed";
			}

			return base.Visible(propertyName, categoryName);
		}
		#endregion

		#region CustomMethodControl
		public string IsValid()
		{
			// A skewed line needs two points that differ in X or Y. Only their XY positions are
			// compared, so points that differ only in Z count as equal.
			if (NormalDirection == "Skewed")
			{
				if (mPoint1 == null || mPoint2 == null)
				{
					return "Please specify skewed plane points.";
				}
				else if (DoubleUtility.IsZero(new IXRARIX.Core.Geometry.Point3D(mPoint1.X, mPoint1.Y, 0).DistanceSquaredTo(new IXRARIX.Core.Geometry.Point3D(mPoint2.X, mPoint2.Y, 0))))
				{
					return "Please specify skewed line points that are different.";
				}
			}
			else if (mPoint1 == null)
			{
				return "Please specify a valid mirror line point.";
			}

			return null;
		}

		/// <summary>
		/// Returns null when a needed point is missing. For a skewed line the first argument is
		/// zNormal × direction, the in-plane perpendicular. Example: p1 (0,0) and p2 (3,4) give
		/// direction (0.6, 0.8, 0) and cross (-0.8, 0.6, 0), anchored at p1 with z = 0.
		/// </summary>
		[Browsable(false)]
		public IXRARIX.Core.Geometry.Plane3D Plane
		{
			get
			{
				//vector normal to the model plane = 001.
				IXRARIX.Core.Geometry.Vector3D zNormal = new IXRARIX.Core.Geometry.Vector3D(0, 0, 1);

				//axis is a skewed axis
				if (NormalDirection == "Skewed")
				{
					if (mPoint1 == null || mPoint2 == null)
					{
						return null;
					}
					//vector along the skewed axis is p2-p1 =normal
					IXRARIX.Core.Geometry.Vector3D normal = new IXRARIX.Core.Geometry.Vector3D(mPoint2.X - mPoint1.X, mPoint2.Y - mPoint1.Y, 0.0);
					// IsValid's check that the two points differ keeps this vector from being zero
					// length before it is normalized.
					normal.Normalize();

					return new IXRARIX.Core.Geometry.Plane3D(zNormal.Cross(normal), normal, new IXRARIX.Core.Geometry.Point3D(mPoint1.X, mPoint1.Y, 0));
				}
				else
				{
					if (mPoint1 == null)
					{
						return null;
					}
					//vector along the axis vertical or horizontal.
					IXRARIX.Core.Geometry.Vector3D normal = new IXRARIX.Core.Geometry.Vector3D(1, 0, 0);
					if (NormalDirection == "Y-Axis")
					{
						normal = new IXRARIX.Core.Geometry.Vector3D(0, 1, 0);
					}

					return new IXRARIX.Core.Geometry.Plane3D(zNormal.Cross(normal), normal, new IXRARIX.Core.Geometry.Point3D(mAxisPoint.X, mAxisPoint.Y, 0));
				}
			}
		}
		#endregion
	}
}
