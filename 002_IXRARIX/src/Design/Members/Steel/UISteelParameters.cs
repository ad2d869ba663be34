/*
 * Exposes a steel member's design parameters as attributed properties for an attribute-driven
 * editor, on top of the UIDesignParameters base. Every getter reads the SteelParameters.Builder
 * held in mOriginal. Every setter first clears mTemplate and then, only if the value really
 * differs, rebuilds mTemplate from mOriginal through UpdateTemplate and changes that one field on
 * it; mOriginal itself is never written here. Composite slab, deck and stud values, torsion
 * settings and bracing flags each sit in their own object and are replaced with With* copies. The
 * overrides of EnumConverter, Category, Visible, CategoryStartsExpanded and GetOrderedCategories
 * supply enum labels, rename and order categories, and hide rows depending on the specification
 * edition and on whether the member is composite.
 */
using System.Diagnostics.CodeAnalysis;
using System.Collections.Generic;
using System.ComponentModel;
using System.Collections.Immutable;
using System;

using IXRARIX.Data;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Shapes.Database;
using IXRARIX.Design.Members.Model;

namespace IXRARIX.Design.Members.Steel
{
    [DisplayName("Steel Design")]
    public class UISteelParameters : UIDesignParameters<SteelParameters.Builder>
    {
        /// <summary>
        /// Lazy delays building each map until its Value is first read, and the map is then kept
        /// for all later reads. The lambda supplies the string for each listed enum member, and
        /// EnumConverter hands the maps out by property name.
        /// </summary>
        static readonly Lazy<IReadOnlyDictionary<string, Enum>> mCodeTypeMap = UIObject.MakeLazyMap(SteelCodes.Specifications, (s) => SteelCodes.Name(s));
        static readonly Lazy<IReadOnlyDictionary<string, Enum>> mConcreteWeightMap = UIObject.MakeLazyMap(SteelParameterEnums.ConcreteWeights, (cw) => SteelParameterEnums.Name(cw));
        static readonly Lazy<IReadOnlyDictionary<string, Enum>> mDeckTypeMap = UIObject.MakeLazyMap(SteelParameterEnums.MetalDecks, (md) => SteelParameterEnums.Name(md));
        /// <summary>
        /// Shared by StartTorsionBC and EndTorsionBC in EnumConverter.
        /// </summary>
        static readonly Lazy<IReadOnlyDictionary<string, Enum>> mBoundaryConditionMap = UIObject.MakeLazyMap(SteelParameterEnums.TorsionBCs, (tbc) => SteelParameterEnums.Name(tbc));
        /// <summary>
        /// This map serves the 2005 compactness choice, and the next one serves the ductility
        /// choice that Visible shows for the 2010, 2016 and 2022 editions.
        /// </summary>
        static readonly Lazy<IReadOnlyDictionary<string, Enum>> mSeismicCompactMap = UIObject.MakeLazyMap(SteelParameterEnums.SeismicCompact2005Types, (sc) => SteelParameterEnums.Name(sc));
        static readonly Lazy<IReadOnlyDictionary<string, Enum>> mSeismicCompact2010Map = UIObject.MakeLazyMap(SteelParameterEnums.SeismicDuctilityTypes, (sd) => SteelParameterEnums.Name(sd));
        static readonly Lazy<IReadOnlyDictionary<string, Enum>> mCompositeConstructionMap = UIObject.MakeLazyMap(SteelParameterEnums.CompositeConstructionTypes, (i) => SteelParameterEnums.Name(i));

        /// <summary>
        /// Replaces any pending template with a new builder made from mOriginal, so every setter's
        /// change starts from mOriginal's values. A change left in mTemplate by an earlier setter
        /// is therefore dropped, and only the most recent edit survives in the template.
        /// </summary>
        protected override void UpdateTemplate()
        {
            mTemplate = new SteelParameters.Builder(mOriginal);
        }

        /// <summary>
        /// Falls back to CompositeBeamParameters.Default when the member is not composite, so the
        /// slab and deck getters still return values; Visible hides those rows in that case.
        /// </summary>
        private CompositeBeamParameters CompositeParams => mOriginal.CompositeBeamParameters ?? CompositeBeamParameters.Default;

        /// <summary>
        /// Passes the builder and the live load reduction values to the base; this class adds no
        /// instance fields of its own.
        /// </summary>
        public UISteelParameters(SteelParameters.Builder parameters, IEnumerable<double> LLReductions)
            : base(parameters, LLReductions)
        {

        }

        /// <summary>
        /// Applies four deck values from a SteelDeck in a single template. Calling the four rib and
        /// weight setters one after another would not give the same result, because each setter
        /// rebuilds mTemplate from mOriginal and drops the previous setter's change. Unlike the
        /// setters, this method does not compare against current values and always leaves a new
        /// template.
        /// </summary>
        public void SetDeckProperties(SteelDeck deck)
        {
            UpdateTemplate();
            mTemplate.CompositeBeamParameters = mOriginal.CompositeBeamParameters
                .WithDeckRibHeight(deck.RibHeight)
                .WithDeckRibWidth(deck.RibWidth)
                .WithDeckRibSpacing(deck.RibSpacing)
                .WithDeckWeight(deck.Weight);
        }

        /// <summary>
        /// Replaces the whole stud set in one template and, like SetDeckProperties, skips the
        /// unchanged-value check.
        /// </summary>
        public void SetStudParameters(StudParameters studs)
        {
            UpdateTemplate();
            mTemplate.CompositeBeamParameters = mOriginal.CompositeBeamParameters.WithStuds(studs);
        }
        
	/// <summary>
	/// mTemplate is cleared before the comparison so that assigning the current value leaves no
	/// template from an earlier edit behind. The comparison reads through the getter, which means
	/// it reads mOriginal and not the template. Example: if mOriginal.CodeType already equals the
	/// chosen specification, the setter ends with mTemplate null.
	/// </summary>
	[DisplayName("Specification")]
	[Description("The specification used for code checks and design.")]
	[Category("Change This")]
        public SteelCodes.Specification CodeType { 
                get { return mOriginal.CodeType; }
                set {
			mTemplate = null;
                	if(CodeType != value) {
				UpdateTemplate();
                    		mTemplate.CodeType = value;
			}
		} 
        }
	/// <summary>
	/// Composite status is only a null test on CompositeBeamParameters. Turning it on installs
	/// CompositeBeamParameters.GetPrefered(), and turning it off sets the template's parameters to
	/// null, so no slab, deck or stud values are carried in it. Category and Visible read this flag
	/// to rename the first category and to hide or show whole groups.
	/// </summary>
	[Category("Change This")]
	[Description("Is the member intended to be a composite beam?")]
	[DisplayName("Composite Beam?")]
	[BooleanText("Yes", "No")]
        public bool IsCompositeBeam { 
                get { return mOriginal.CompositeBeamParameters != null; }
                set {
			mTemplate = null;
                	if(IsCompositeBeam != value) {
				UpdateTemplate();
                    		mTemplate.CompositeBeamParameters = value ? CompositeBeamParameters.GetPrefered() : null;
			}
		} 
        }
        /// <summary>
        /// Shares its display name with SeismicCompact2010. Visible shows this row for AISC 2005
        /// specifications and the other row for 2010, 2016 and 2022, so each of these editions
        /// shows one "Seismic Compactness" row.
        /// </summary>
        [DisplayName("Seismic Compactness")]
        [Description("Specify whether sections should be checked for seismic compactness per the AISC\r\nSeismic Provisions (341). Special Moment Frame and Buckling-Restrained Braced \r\nFrame systems have special compactness criteria.")]
        [Category("Change This")]
        public SeismicCompact2005 SeismicCompact { 
                get { return mOriginal.SeismicCompact2005; }
                set {
                        mTemplate = null;
                        if(SeismicCompact != value) {
                                UpdateTemplate();
                                mTemplate.SeismicCompact2005 = value;
                        }
                } 
        }
        /// <summary>
        /// Stored as SeismicDuctileType. For AISC 2022 its value also decides whether MaterialRy is
        /// shown: the row is hidden when the value is Ordinary.
        /// </summary>
        [DisplayName("Seismic Compactness")]
        [Description("Specify whether sections should be checked for seismic compactness per the AISC\r\nSeismic Provisions (341).")]
        [Category("Change This")]
        public SeismicDuctility2010 SeismicCompact2010
        {
            get { return mOriginal.SeismicDuctileType; }
            set
            {
                mTemplate = null;
                if (SeismicCompact2010 != value)
                {
                    UpdateTemplate();
                    mTemplate.SeismicDuctileType = value;
                }
            }
        }
        /// <summary>
        /// The Units attribute declares a unitless value with a specified range from 1 to 2.
        /// Doubles here are compared with DoubleUtility.Equals instead of !=, so that utility
        /// decides whether an edit counts as a change.
        /// </summary>
        [DisplayName("  Material Ry")]
        [Description("Ratio of the expected yield stress to the specified minimum yield stress, Fy")]
        [Category("Change This")]
	[Units(ETUnit.UNITLESS_UNIT, ETUnitRange.SPECIFIED_RANGE, 1, 2)]
        public double MaterialRy
        {
            get { return mOriginal.MaterialRy; }
            set
            {
                mTemplate = null;
                if (!DoubleUtility.Equals(MaterialRy, value))
                {
                    UpdateTemplate();
                    mTemplate.MaterialRy = value;
                }
            }
        }

        /// <summary>
        /// Visible shows this row only for AISC 2016 and 2022 specifications.
        /// </summary>
        [DisplayName("Check Constrained Axis FTB?")]
        [Description("Should the limit state of Constrained Axis Flexural-Torsional Buckling be checked?\r\nThis Limit State only applies to I-shaped members with minor-axis lateral bracing at the flange. See AISC 360 Section E4.(d)")]
        [Category("Change This")]
        [BooleanText("Yes", "No")]
        public bool CheckConstrainedFTB
        {
            get { return mOriginal.CheckConstrainedFTB; }
            set
            {
                mTemplate = null;
                if (CheckConstrainedFTB != value)
                {
                    UpdateTemplate();
                    mTemplate.CheckConstrainedFTB = value;
                }
            }
        }

        /// <summary>
        /// Read through CompositeParams, so a non-composite member reports the default construction
        /// type. For a composite member, choosing Shored makes Visible hide every category whose
        /// name contains "Bracing".
        /// </summary>
        [DisplayName("Construction Type")]
        [Description("Define the pre-composite demands (strength and deflection) for the beam-slab system.\n" +
            "Shored: The beam is continuously shored during construction resulting in no pre-composite demands.\n" +
            "Unshored (Approximate): Calculate the pre-composite demands using a simple-span beam model loaded uniformly by the weight of the beam, slab, and deck.\n" +
            "Unshored (Defined Loads): Use the analysis results from load combinations marked as 'Construction' to determine pre-composite demands.")]
        [Category("Concrete Slab")]
        public CompositeConstructionType ConstructionType
        {
            get { return CompositeParams.ConstructionType; }
            set
            {
                mTemplate = null;
                if (ConstructionType != value)
                {
                    UpdateTemplate();
                    mTemplate.CompositeBeamParameters = mOriginal.CompositeBeamParameters.WithConstructionType(value);
                }
            }
        }
        
        /// <summary>
        /// This setter and the other slab and deck setters replace the composite object with a
        /// With* copy of mOriginal's object, with one field changed. The comparison uses the value
        /// from CompositeParams.
        /// </summary>
        [DisplayName("Strength, f'c")]
        [Description("Specifies the 28-day compressive strength of the concrete.")]
        [Category("Concrete Slab")]
	[Units(ETUnit.STRESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
        public double Fc
        {
            get { return CompositeParams.Fc; }
            set
            {
                mTemplate = null;
                if (!DoubleUtility.Equals(Fc, value))
                {
                    UpdateTemplate();
                    mTemplate.CompositeBeamParameters = mOriginal.CompositeBeamParameters.WithFc(value);
                }
            }
        }

        [DisplayName("Thickness")]
        [Description("Specifies the slab height, as measured from the top of the slab to the top of the steel beam.")]
        [Category("Concrete Slab")]
	[Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        public double SlabThickness
        {
            get { return CompositeParams.SlabThickness; }
            set
            {
                mTemplate = null;
                if (!DoubleUtility.Equals(SlabThickness, value))
                {
                    UpdateTemplate();
                    mTemplate.CompositeBeamParameters = mOriginal.CompositeBeamParameters.WithSlabThickness(value);
                }
            }
        }

        [DisplayName("Weight")]
        [Description("Selects from typical concrete unit weights.  Normal-weight concrete is the default.  \r\nLightweight concrete may reduce shear stud capacities.")]
        [Category("Concrete Slab")]
        public ConcreteWeight ConcreteWeight
        {
            get { return CompositeParams.ConcreteWeight; }
            set
            {
                mTemplate = null;
                if (ConcreteWeight != value)
                {
                    UpdateTemplate();
                    mTemplate.CompositeBeamParameters = mOriginal.CompositeBeamParameters.WithConcreteWeight(value);
                }
            }
        }

        [DisplayName("Beam Spacing")]
        [Description("Defines the distance between adjacent beams.  Effective slab width is based on this value.\r\nYou should conservatively use the smallest applicable distance.")]
        [Category("Concrete Slab")]
	[Units(ETUnit.LENGTH_LARGE_UNIT, ETUnitRange.POSITIVE_VALUE)]
        public double BeamSpacing
        {
            get { return CompositeParams.BeamSpacing; }
            set
            {
                mTemplate = null;
                if (!DoubleUtility.Equals(BeamSpacing, value))
                {
                    UpdateTemplate();
                    mTemplate.CompositeBeamParameters = mOriginal.CompositeBeamParameters.WithBeamSpacing(value);
                }
            }
        }

        /// <summary>
        /// Turning this on makes SpandrelOverhang visible for composite members.
        /// </summary>
        [DisplayName("Is Spandrel?")]
        [Description("If members in this group are spandrel beams (at the edge of the slab), check this box and\r\nenter the slab overhang below.")]
        [Category("Concrete Slab")]
        [BooleanText("Yes", "No")]
        public bool IsSpandrel
        {
            get { return CompositeParams.IsSpandrel; }
            set
            {
                mTemplate = null;
                if (IsSpandrel != value)
                {
                    UpdateTemplate();
                    mTemplate.CompositeBeamParameters = mOriginal.CompositeBeamParameters.WithIsSpandrel(value);
                }
            }
        }
        
        /// <summary>
        /// Stored as CompositeBeamParameters.EdgeDistance. Visible shows this row only when the
        /// member is composite and IsSpandrel is set.
        /// </summary>
        [DisplayName("  Overhang")]
        [Description("Specifies the distance from the centerline of the beam to the edge of the slab for spandrel beams.\r\nThis value is used in determining the effective width of the slab.")]
        [Category("Concrete Slab")]
	[Units(ETUnit.LENGTH_LARGE_UNIT, ETUnitRange.POSITIVE_VALUE)]
        public double SpandrelOverhang
        {
            get { return CompositeParams.EdgeDistance; }
            set
            {
                mTemplate = null;
                if (!DoubleUtility.Equals(SpandrelOverhang, value))
                {
                    UpdateTemplate();
                    mTemplate.CompositeBeamParameters = mOriginal.CompositeBeamParameters.WithEdgeDistance(value);
                }
            }
        }
        
	/// <summary>
	/// The row shows fixed text, and the DialogControl attribute marks it as a dialog row. In this
	/// class, stud values change only through SetStudParameters.
	/// </summary>
	[DisplayName("Anchors")]
	[Description("Click to define the anchor parameters.")]
	[DialogControl]
	[Category("Deck and Anchors")]
	public string StudParameters => "Define...";
	
	/// <summary>
	/// The null-conditional gives null for a non-composite member, and Visible hides the row in
	/// that case.
	/// </summary>
	[DisplayName("  Type")]
	[Category("Deck and Anchors")]
	[Description("The stud Type, Length, and Number of transverse rows.")]
	public string StudText => mOriginal.CompositeBeamParameters?.Studs.PrintStuds;

	[DisplayName("  Spacing")]
	[Category("Deck and Anchors")]
	[Description("The number of equal member divisions and the corresponding stud spacing values.")]
	public string StudSpacingText => mOriginal.CompositeBeamParameters?.Studs.PrintSpacing;

        /// <summary>
        /// A deck type other than MetalDeck.None is what makes the database profile row and the
        /// deck dimension rows visible.
        /// </summary>
        [DisplayName("Deck Type")]
        [Description("Selects whether or not there is a metal deck and the deck's orientation.  This choice\r\naffects shear stud capacities, size and spacing requirements.")]
        [Category("Deck and Anchors")]
        public MetalDeck DeckType
        {
            get { return CompositeParams.DeckType; }
            set
            {
                mTemplate = null;
                if (DeckType != value)
                {
                    UpdateTemplate();
                    mTemplate.CompositeBeamParameters = mOriginal.CompositeBeamParameters.WithDeckType(value);
                }
            }
        }

        /// <summary>
        /// Fixed text like StudParameters. Deck values from a SteelDeck can be applied all together
        /// through SetDeckProperties.
        /// </summary>
        [DisplayName("  Database Profile")]
        [Description("Select deck properties from the steel deck database.")]
        [DialogControl]
        [Category("Deck and Anchors")]
        public string DatabaseDeckProfile => "Select...";

        /// <summary>
        /// Each of the four deck setters changes one field on its own. SetDeckProperties is the way
        /// to apply all four in one template.
        /// </summary>
        [DisplayName("  Rib Height")]
        [Description("Total height, or depth, of the metal deck.  This height reduces the effective thickness of the slab.")]
        [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        [Category("Deck and Anchors")]
        public double DeckRibHeight
        {
            get { return CompositeParams.DeckRibHeight; }
            set
            {
                mTemplate = null;
                if (!DoubleUtility.Equals(DeckRibHeight, value))
                {
                    UpdateTemplate();
                    mTemplate.CompositeBeamParameters = mOriginal.CompositeBeamParameters.WithDeckRibHeight(value);
                }
            }
        }

        [DisplayName("  Rib Width")]
        [Description("Specifies the average rib width of the metal deck.  You may enter the haunch width\r\nif the deck is split over the beam.")]
        [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        [Category("Deck and Anchors")]
        public double DeckRibWidth
        {
            get { return CompositeParams.DeckRibWidth; }
            set
            {
                mTemplate = null;
                if (!DoubleUtility.Equals(DeckRibWidth, value))
                {
                    UpdateTemplate();
                    mTemplate.CompositeBeamParameters = mOriginal.CompositeBeamParameters.WithDeckRibWidth(value);
                }
            }
        }

        [DisplayName("  Rib Spacing")]
        [Description("Specifies the rib spacing of the metal deck.")]
        [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        [Category("Deck and Anchors")]
        public double DeckRibSpacing
        {
            get { return CompositeParams.DeckRibSpacing; }
            set
            {
                mTemplate = null;
                if (!DoubleUtility.Equals(DeckRibSpacing, value))
                {
                    UpdateTemplate();
                    mTemplate.CompositeBeamParameters = mOriginal.CompositeBeamParameters.WithDeckRibSpacing(value);
                }
            }
        }

        /// <summary>
        /// Declared not negative, unlike the positive rib dimensions, so zero passes the unit
        /// range.
        /// </summary>
        [DisplayName("  Deck Weight")]
        [Description("The weight of the metal decking.")]
        [Units(ETUnit.PRESSURE_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
        [Category("Deck and Anchors")]
        public double DeckWeight
        {
            get { return CompositeParams.DeckWeight; }
            set
            {
                mTemplate = null;
                if (!DoubleUtility.Equals(DeckWeight, value))
                {
                    UpdateTemplate();
                    mTemplate.CompositeBeamParameters = mOriginal.CompositeBeamParameters.WithDeckWeight(value);
                }
            }
        }

	/// <summary>
	/// The toggle is only a null test on mOriginal.Fy. Turning it on puts 36.0 into the template,
	/// and turning it off clears the value to null. While the value is null the Fy getter reports
	/// 50.0, but Visible hides that row.
	/// </summary>
	[DisplayName("Override Fy?")]
	[Description("Specify a Fy value to use in all checks, and ignore material Fy defined in the model \r\nand the design material.  (If you have mill certification that a material yield is \r\ngreater than the minimum you may be able to use the extra capacity.)")]
	[Category("Overrides")]
	[BooleanText("Yes", "No")]
        public bool OverrideFy { 
                get { return mOriginal.Fy != null; }
                set {
			mTemplate = null;
			if(OverrideFy != value) {
				UpdateTemplate();
                    		mTemplate.Fy = value ? 36.0 : new double?();
			}
		} 
        }
	/// <summary>
	/// The comparison uses the getter's fallback. With no override, assigning 50.0 matches the
	/// reported 50.0 and leaves mTemplate null. Assigning 46.0 builds a template with Fy = 46.0,
	/// which also makes OverrideFy read true once that template becomes mOriginal.
	/// </summary>
	[DisplayName(" Fy")]
	[Description("Enter a yield stress to use for material properties instead of the minimum yield stress\r\nspecified in the database material.  This is an optional override.")]
	[Category("Overrides")]
	[Units(ETUnit.STRESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
        public double Fy { 
                get { return mOriginal.Fy ?? 50.0; }
                set {
			mTemplate = null;
                	if(!DoubleUtility.Equals(Fy, value)) {
				UpdateTemplate();
                    		mTemplate.Fy = value;
			}
		} 
        }

	/// <summary>
	/// Turning it on sets Cb to 1.0, the same value the Cb getter reports when no override exists.
	/// </summary>
	[DisplayName("Override Cb?")]
	[Description("Disables the automatic determination of Cb.  In situations where beams are split into \r\nmultiple elements, Cb may be conservatively determined in the software.  Checking this\r\nallows you to perform your own calculation.")]
	[Category("Overrides")]
	[BooleanText("Yes", "No")]
        public bool OverrideCb { 
                get { return mOriginal.Cb != null; }
                set {
			mTemplate = null;
			if(OverrideCb != value) {
				UpdateTemplate();
                    		mTemplate.Cb = value ? 1.0 : new double?();
			}
		} 
        }
	/// <summary>
	/// Visible hides this row for composite members even when an override value is stored.
	/// </summary>
	[DisplayName(" Cb")]
	[Description("The Bending Coefficient (Cb), which depends on the moment gradient along the member.")]
	[Category("Overrides")]
	[Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
        public double Cb { 
                get { return mOriginal.Cb ?? 1.0; }
                set {
			mTemplate = null;
			if (!DoubleUtility.Equals(Cb, value)) {
				UpdateTemplate();
                    		mTemplate.Cb = value;
			}
		} 
        }

	/// <summary>
	/// Turning it on puts 0.01 into the template, which matches the HSStdes getter's fallback.
	/// </summary>
	[DisplayName("Override HSS t_des?")]
	[Description("Allows for the HSS design wall thickness, t_des, to be overridden.\r\nThis setting is ignored for shapes that do not have a rectangular tube or pipe profile.")]
	[Category("Overrides")]
	[BooleanText("Yes", "No")]
        public bool OverrideHSStdes { 
                get { return mOriginal.HSStdes != null; }
                set {
			mTemplate = null;
			if(OverrideHSStdes != value) {
				UpdateTemplate();
                    		mTemplate.HSStdes = value ? 0.01 : new double?();
			}
		} 
        }
	[DisplayName(" HSS t_des")]
	[Description("The HSS design wall thickness, t_des, to be used in calculations involving wall thickness.\r\nNote, this does not affect overall section properties of the shape.")]
	[Category("Overrides")]
	[Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
        public double HSStdes { 
                get { return mOriginal.HSStdes ?? 0.01; }
                set {
			mTemplate = null;
                	if(!DoubleUtility.Equals(HSStdes, value))  {
				UpdateTemplate();
                    		mTemplate.HSStdes = value;
			}
		} 
        }

        /// <summary>
        /// Torsion settings sit in a TorsionParameters object that is replaced with a With* copy.
        /// Unlike the composite getters, these getters read mOriginal.TorsionParameters with no
        /// fallback. This row is hidden for composite members, and while it is off both boundary
        /// rows are hidden too.
        /// </summary>
        [DisplayName("Advanced Torsion")]
        [Description("Calculate warping stresses for torsion.")]
        [Category("Overrides")]
        [BooleanText("Yes", "No")] 
        public bool AdvancedTorsionCheck { 
                get { return mOriginal.TorsionParameters.PerformAdvancedTorsion; }
                set {
			mTemplate = null;
			if(AdvancedTorsionCheck != value) {
				UpdateTemplate();
                    		mTemplate.TorsionParameters = mOriginal.TorsionParameters.WithAdvancedTorsionCheck(value);
			}
		} 
        }
	/// <summary>
	/// Both boundary properties get their labels from the shared mBoundaryConditionMap. They show
	/// only when AdvancedTorsionCheck is on and the member is not composite.
	/// </summary>
	[Category("Overrides")]
	[Description("Specify the type of warping restraint at the start of the member.")]
	[DisplayName(" Start Boundary")]
        public TorsionBC StartTorsionBC { 
                get { return mOriginal.TorsionParameters.StartBC; }
                set {
			mTemplate = null;
			if(StartTorsionBC != value) {
				UpdateTemplate();
                    		mTemplate.TorsionParameters = mOriginal.TorsionParameters.WithStartBC(value);
			}
		} 
        }
	[DisplayName(" End Boundary")]
	[Description("Specify the type of warping restraint at the end of the member.")]
	[Category("Overrides")]
        public TorsionBC EndTorsionBC { 
                get { return mOriginal.TorsionParameters.EndBC; }
                set {
			mTemplate = null;
			if(EndTorsionBC != value) {
				UpdateTemplate();
                    		mTemplate.TorsionParameters = mOriginal.TorsionParameters.WithEndBC(value);
			}
		} 
        }

        /// <summary>
        /// Each brace flag reads and writes one BraceLocation of the Bracing object, and
        /// WithTorsionalRestraint returns the changed copy that goes into the template. Visible
        /// hides the whole Torsional Bracing category for composite members.
        /// </summary>
        [DisplayName("Lateral Top (+y)")]
        [Description("Do the braces at the specified locations provide torsional restraint?\r\nThis is used to determine the Torsional Unbraced Length")]
        [Category("Torsional Bracing")]
        [BooleanText("Torsion Restrained", "Torsion Unrestrained")]
        public bool TopBraceIsTorsion
        {
            get { return mOriginal.Bracing.IsTorsionalRestraint(BraceLocation.TopLateral); }
            set
            {
                mTemplate = null;
                if (TopBraceIsTorsion != value)
                {
                    UpdateTemplate();
                    mTemplate.Bracing = mOriginal.Bracing.WithTorsionalRestraint(BraceLocation.TopLateral, value);
                }
            }
        }
        [DisplayName("Lateral Bottom (-y)")]
        [Description("Do the braces at the specified locations provide torsional restraint?\r\nThis is used to determine the Torsional Unbraced Length")]
        [Category("Torsional Bracing")]
        [BooleanText("Torsion Restrained", "Torsion Unrestrained")]
        public bool BottomBraceIsTorsion
        {
            get { return mOriginal.Bracing.IsTorsionalRestraint(BraceLocation.BottomLateral); }
            set
            {
                mTemplate = null;
                if (BottomBraceIsTorsion != value)
                {
                    UpdateTemplate();
                    mTemplate.Bracing = mOriginal.Bracing.WithTorsionalRestraint(BraceLocation.BottomLateral, value);
                }
            }
        }
        [DisplayName("Strong (z)")]
        [Description("Do the braces at the specified locations provide torsional restraint?\r\nThis is used to determine the Torsional Unbraced Length")]
        [Category("Torsional Bracing")]
        [BooleanText("Torsion Restrained", "Torsion Unrestrained")]
        public bool StrongBraceIsTorsion
        {
            get { return mOriginal.Bracing.IsTorsionalRestraint(BraceLocation.Strong); }
            set
            {
                mTemplate = null;
                if (StrongBraceIsTorsion != value)
                {
                    UpdateTemplate();
                    mTemplate.Bracing = mOriginal.Bracing.WithTorsionalRestraint(BraceLocation.Strong, value);
                }
            }
        }


        /// <summary>
        /// Matches on property-name strings. If one of these properties is renamed without updating
        /// its string here, the lookup falls through to the base converter without any error.
        /// </summary>
        public override IReadOnlyDictionary<string, System.Enum> EnumConverter(string propertyName)
        {
            if (propertyName == "CodeType") return mCodeTypeMap.Value;
            if (propertyName == "StartTorsionBC" || propertyName == "EndTorsionBC") return mBoundaryConditionMap.Value;
            if (propertyName == "ConstructionType") return mCompositeConstructionMap.Value;
            if (propertyName == "ConcreteWeight") return mConcreteWeightMap.Value;
            if (propertyName == "DeckType") return mDeckTypeMap.Value;
            if (propertyName == "SeismicCompact") return mSeismicCompactMap.Value;
            if (propertyName == "SeismicCompact2010") return mSeismicCompact2010Map.Value;
            return base.EnumConverter(propertyName);
        }

        /// <summary>
        /// Takes the category the base reports and rewrites two of them. These rewritten labels are
        /// the ones listed in mCategoryOrder and tested in CategoryStartsExpanded.
        /// </summary>
        public override string Category(string propertyName)
        {
            var category = base.Category(propertyName);

            if (category == "Change This")
            {
                // Example: with CompositeBeamParameters set, a property declared under "Change
                // This", such as CodeType, is shown under "Composite Beam"; without it, the
                // property is shown under "Steel".
                return IsCompositeBeam ? "Composite Beam" : "Steel";
            }
            if (category == "Bracing" && IsCompositeBeam)
            {
                return category + " (Pre-composite)";
            }

            return category;
        }

        /// <summary>
        /// The rules are checked in order and the first match returns. For a composite member with
        /// Shored construction, any bracing category is hidden before any property rule runs. For a
        /// non-composite member, Concrete Slab and Deck and Anchors rows return false at the
        /// category test and never reach the SpandrelOverhang or deck rules.
        /// </summary>
        public override bool Visible(string propertyName, string categoryName)
        {
            // Checked ahead of the broader Contains test below. For a composite member that is not
            // Shored, only this rule hides Torsional Bracing.
            if (categoryName == "Torsional Bracing")
            {
                return !IsCompositeBeam;
            }
            // Contains matches both "Bracing" and "Bracing (Pre-composite)".
            if (categoryName.Contains("Bracing") && IsCompositeBeam && ConstructionType == CompositeConstructionType.Shored)
            {
                return false;
            }
            if (propertyName == "StrongBraceType")
            {
                return !IsCompositeBeam;
            }
            // For composite members this block does nothing, and the property rules below decide;
            // the last one is base.Visible.
            if (categoryName == "Concrete Slab" || categoryName == "Deck and Anchors")
            {
                if (!IsCompositeBeam)
                {
                    return false;
                }
            }
            // Weak-axis deflection rows are hidden for composite members; for other members the
            // base decides.
            if (propertyName == "WeakDeflectionType" || propertyName == "LiveDeflectionLimitWeak" || 
                propertyName == "WindOrSnowDeflectionLimitWeak" ||
                propertyName == "DeadPlusLiveDeflectionLimitWeak" || 
                propertyName == "OtherDeflectionLimitWeak")
            {
                return !IsCompositeBeam && base.Visible(propertyName, categoryName);
            }
            // Each override value shows only after its toggle has stored a non-null value.
            if (propertyName == "Fy")
            {
                return mOriginal.Fy != null;
            }
            if (propertyName == "Cb")
            {
                return !IsCompositeBeam && mOriginal.Cb != null;
            }
            if (propertyName == "HSStdes")
            {
                return mOriginal.HSStdes != null;
            }
            if (propertyName == "AdvancedTorsionCheck")
            {
                return !IsCompositeBeam;
            }
            if (propertyName == "StartTorsionBC" || propertyName == "EndTorsionBC")
            {
                return !IsCompositeBeam && AdvancedTorsionCheck;
            }
            // A 2005 specification shows this compactness row, while SeismicCompact2010 depends on
            // the 2010, 2016 and 2022 test below.
            if (propertyName == "SeismicCompact")
            {
                return SteelCodes.IsAISC2005(mOriginal.CodeType);
            }
            if(propertyName == "SeismicCompact2010")
            {
                return SteelCodes.IsAISC2010(mOriginal.CodeType) || SteelCodes.IsAISC2016(mOriginal.CodeType) || SteelCodes.IsAISC2022(mOriginal.CodeType);
            }
            // Example: AISC 2016 shows Ry for every ductility type. AISC 2022 hides Ry when the
            // type is Ordinary and shows it for any other type. AISC 2010 matches neither clause.
            if(propertyName == "MaterialRy")
            {
                return SteelCodes.IsAISC2016(mOriginal.CodeType) || 
                    (SteelCodes.IsAISC2022(mOriginal.CodeType) && mOriginal.SeismicDuctileType != SeismicDuctility2010.Ordinary);
            }
            if (propertyName == "CheckConstrainedFTB")
            {
                return SteelCodes.IsAISC2016(mOriginal.CodeType) || SteelCodes.IsAISC2022(mOriginal.CodeType);
            }
            if (propertyName == "SpandrelOverhang")
            {
                return IsCompositeBeam && CompositeParams.IsSpandrel;
            }
            // Deck rows need both a composite member and a deck type other than None.
            if (propertyName == "DatabaseDeckProfile" || propertyName == "DeckRibHeight" || propertyName == "DeckRibWidth" ||
                propertyName == "DeckRibSpacing" || propertyName == "DeckWeight")
            {
                return IsCompositeBeam && CompositeParams.DeckType != MetalDeck.None;
            }
	    if( propertyName == "StudParameters" || propertyName == "StudText" || propertyName == "StudSpacingText")
	    {
                return IsCompositeBeam;
	    }
            return base.Visible(propertyName, categoryName);
        }

        /// <summary>
        /// Bracing categories open expanded, except names that contain "Torsional". "Composite
        /// Beam", "Concrete Slab" and "Deck and Anchors" are not listed here, so the base decides
        /// for them.
        /// </summary>
        public override bool CategoryStartsExpanded(string categoryName)
        {
            if (categoryName == "Steel") return true;
            if (categoryName.Contains("Bracing")) return !categoryName.Contains("Torsional");
            if (categoryName == "Deflections - Strong (dy)") return true;
            if (categoryName == "Deflections - Weak (dz)") return true;
            if (categoryName == "Axial") return false;
            if (categoryName == "Size Constraints") return true;
            if (categoryName == "Overrides") return false;
            return base.CategoryStartsExpanded(categoryName);
        }

        /// <summary>
        /// Fixed display order of the categories. The list holds both names each renamed category
        /// can take, because Category returns either "Steel" or "Composite Beam" and either
        /// "Bracing" or "Bracing (Pre-composite)".
        /// </summary>
        static readonly ImmutableList<string> mCategoryOrder =
            ImmutableList<string>.Empty
                .Add("Steel")
                .Add("Composite Beam")
                .Add("Bracing")
                .Add("Bracing (Pre-composite)")
                .Add("Torsional Bracing")
                .Add("Deflections - Strong (dy)")
                .Add("Deflections - Weak (dz)")
                .Add("Concrete Slab")
                .Add("Deck and Anchors")
                .Add("Axial")
                .Add("Size Constraints")
                .Add("Overrides");

        /// <summary>
        /// Returns the same shared immutable list on every call.
        /// </summary>
        public override ImmutableList<string> GetOrderedCategories() => mCategoryOrder;
    }
}
