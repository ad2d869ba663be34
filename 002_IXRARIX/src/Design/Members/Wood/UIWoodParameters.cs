/*
 * Presents the wood design settings held in a WoodParameters.Builder as attribute-described
 * properties for an editor driven by the base UIDesignParameters class. Every getter reads the
 * current builder, mOriginal. Every setter first discards any pending edit in mTemplate and, only
 * when the new value really differs, rebuilds mTemplate as a copy of mOriginal carrying that one
 * change. Nested settings are replaced through the Configuration and CData values' With methods.
 * The overrides near the end answer, by property or category name, the enum maps, the Vy/Vz list,
 * visibility, category renaming, initial expansion and category order. The private C-factor
 * helpers at the bottom translate between the Ignore, Calculate and Override options and the
 * CFactorInfo kept per factor, reading a missing value as 1.
 */
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;
using System;
using System.Collections.Generic;
using System.Collections.Immutable;
using System.ComponentModel;
using System.Linq;

namespace IXRARIX.Design.Members.Wood
{
   /// <summary>
   /// Getters read mOriginal, so a value written through a setter is not reflected by the getter on
   /// this object; the change lives only in mTemplate. Each set replaces mTemplate, so at most one
   /// changed property is carried at a time. Example: setting BoltCount and then HasBoltHoles
   /// leaves a template built from the untouched original that holds only the bolt hole change.
   /// </summary>
   [DisplayName("Wood Design")]
   public class UIWoodParameters : UIDesignParameters<WoodParameters.Builder>
   {
      /// <summary>
      /// Each lazy map is built by the base MakeLazyMap helper from an enum list and a name
      /// function on the first read of Value. Because the maps are static, one map per enum kind is
      /// shared by every instance. EnumConverter hands them out by property name.
      /// </summary>
      private static Lazy<IReadOnlyDictionary<string, Enum>> mSpecificationMap = MakeLazyMap(WoodCodes.Specifications, s => WoodCodes.Name(s));
      /// <summary>
      /// Serves the BeamType property, keyed by the text WoodParameterEnums.Name gives each beam
      /// type.
      /// </summary>
      private static Lazy<IReadOnlyDictionary<string, Enum>> mBeamTypeMap = MakeLazyMap(WoodParameterEnums.BeamTypes, bt => WoodParameterEnums.Name(bt));
      /// <summary>
      /// Serves the LoadingPattern property.
      /// </summary>
      private static Lazy<IReadOnlyDictionary<string, Enum>> mLoadingPatternMap = MakeLazyMap(WoodParameterEnums.LoadingPatterns, lp => WoodParameterEnums.Name(lp));
      /// <summary>
      /// Serves EndNotchType, whose current value also decides which notch fields Visible shows.
      /// </summary>
      private static Lazy<IReadOnlyDictionary<string, Enum>> mNotchTypeMap = MakeLazyMap(WoodParameterEnums.NotchTypes, nt => WoodParameterEnums.Name(nt));
      /// <summary>
      /// Serves the pole/pile Treatment property.
      /// </summary>
      private static Lazy<IReadOnlyDictionary<string, Enum>> mConditionTreatmentMap = MakeLazyMap(WoodParameterEnums.ConditionTreatments, ct => WoodParameterEnums.Name(ct));
      /// <summary>
      /// Serves the KM property, which Visible shows only while CT is calculated.
      /// </summary>
      private static Lazy<IReadOnlyDictionary<string, Enum>> mWoodKMMap = MakeLazyMap(WoodParameterEnums.WoodKMs, km => WoodParameterEnums.Name(km));
      /// <summary>
      /// Serves MoistureCondition.
      /// </summary>
      private static Lazy<IReadOnlyDictionary<string, Enum>> mWoodMoistureMap = MakeLazyMap(WoodParameterEnums.WoodMoistures, m => WoodParameterEnums.Name(m));
      /// <summary>
      /// Serves TempRange.
      /// </summary>
      private static Lazy<IReadOnlyDictionary<string, Enum>> mTempRangeMap = MakeLazyMap(WoodParameterEnums.WoodTemps, t => WoodParameterEnums.Name(t));
      /// <summary>
      /// Shared by all six C-factor option properties (CM, Ct, Ci, Cr, CT and Cb) in EnumConverter,
      /// because they all use the CFactorOption enum.
      /// </summary>
      private static Lazy<IReadOnlyDictionary<string, Enum>> mCFactorOptoinsMap = MakeLazyMap(WoodParameterEnums.CFactorOptions, cf => WoodParameterEnums.Name(cf));

      /// <summary>
      /// These two strings are the only values the BearingForceIsVy getter produces. Its setter
      /// treats exactly "Vy" as true and any other text as false, so the spellings here and in that
      /// property must stay in step.
      /// </summary>
      private static readonly Lazy<IReadOnlyList<string>> mBearingDirectionValues = new Lazy<IReadOnlyList<string>>(() => new List<string> { "Vy", "Vz" });

      /// <summary>
      /// Returned as is by GetOrderedCategories. Every Category attribute string used below appears
      /// here, as does "Wood", which Category substitutes for the base placeholder. Bracing, Size
      /// Constraints, Axial and the two deflection entries are not used by any property in this
      /// class. A new category name has to be added here to be part of the returned order.
      /// </summary>
      private static readonly ImmutableList<string> mCategoryOrder = ImmutableList<string>.Empty.Add("Wood")
                                                                                                 .Add("Bracing")
                                                                                                 .Add("Size Constraints")
                                                                                                 .Add("Configuration")
                                                                                                 .Add("Axial")
                                                                                                 .Add("Beam")
                                                                                                 .Add("Deflections - Strong (dy)")
                                                                                                 .Add("Deflections - Weak (dz)")
                                                                                                 .Add("C-Factors")
                                                                                                 .Add("Overrides")
                                                                                                 .Add("Material Overrides");
      /// <summary>
      /// Replaces mTemplate with a fresh builder constructed from mOriginal. A template therefore
      /// always starts from the unedited parameters plus whichever single change the calling setter
      /// then writes into it. Every setter calls this only after clearing mTemplate and finding a
      /// real difference.
      /// </summary>
      protected override void UpdateTemplate()
      {
         // Built from mOriginal rather than from an existing template, which is why an earlier
         // pending change is never carried forward.
         mTemplate = new WoodParameters.Builder(mOriginal);
      }

      /// <summary>
      /// Passes both arguments straight to the base. No wood-specific state is set up here because
      /// the maps and lists are static and all property state lives in the builder.
      /// </summary>
      public UIWoodParameters(WoodParameters.Builder parameters, IEnumerable<double> LLReductions) : base(parameters, LLReductions)
      {
      }

      /// <summary>
      /// The setter below shows the pattern that every property setter in this class follows.
      /// </summary>
      [DisplayName("Specification")]
      [Description("The specification used for code checks and design.")]
      [Category("Wood")]
      public WoodCodes.Specification Specification
      {
         get
         {
            // CodeType on the builder is shown under the name Specification; EnumConverter is
            // keyed by this property name, not by CodeType.
            return mOriginal.CodeType;
         }
         set
         {
            // Clearing first means that writing the current value also throws away an earlier
            // pending edit. Example: a set to a different specification builds a template holding
            // it; a following set back to the original specification clears that template and,
            // finding no difference, builds nothing, leaving mTemplate null.
            mTemplate = null;
            if (mOriginal.CodeType != value)
            {
               UpdateTemplate();
               // Written to the template only; mOriginal.CodeType, and so the getter above, still
               // reports the old specification.
               mTemplate.CodeType = value;
            }
         }
      }

      [Description("This allows you to specify the existence of bolt holes in the member.  Note that \r\nthe bolt holes affect axial checks only (pure axial and combined axial + bending).  \r\nIt is assumed that the bolts go through the width of the member (‘b’ dimension) and \r\nnot the depth.  It is also assumed that all bolt holes are at the same section.  \r\nA third assumption is that the section is rectangular.  This option should not be \r\nused for shape groups with circular or other non-rectangular cross sections.")]
      [DisplayName("Has Bolt Holes")]
      [Category("Configuration")]
      [BooleanText("Yes", "No")]
      public bool HasBoltHoles
      {
         // Also decides whether BoltCount and BoltHoleDiameter are shown; see Visible.
         get { return mConfig.UseBoltHoleReduction; }
         set
         {
            mTemplate = null;
            if (mConfig.UseBoltHoleReduction != value)
            {
               UpdateTemplate();
               // mConfig comes from mOriginal, so WithBoltHoleReduction starts from the original
               // configuration. Its result replaces the template's whole Configuration.
               mTemplate.Configuration = mConfig.WithBoltHoleReduction(value);
            }
         }
      }

      [Description("Specify the number of bolt holes through the member.")]
      [DisplayName("  # bolts")]
      [Category("Configuration")]
      [IntValueRange(0, false)]
      public int BoltCount
      {
         // Visible only while bolt hole reduction is on in the original configuration.
         get { return mConfig.NumBolts; }
         set
         {
            mTemplate = null;
            // Compared as plain integers. Example: NumBolts is 2; setting 4 gives a template whose
            // configuration has 4 bolts, while this getter still returns 2; setting 2 again clears
            // that template.
            if (mConfig.NumBolts != value)
            {
               UpdateTemplate();
               // Any other configuration field keeps its original value in the new configuration,
               // because the With call starts from mConfig and not from the template.
               mTemplate.Configuration = mConfig.WithNumBolts(value);
            }
         }
      }

      [Description("Specify the diameter of the bolt holes.  All bolt holes are assumed to have this diameter.")]
      [DisplayName("  Hole Diameter")]
      [Category("Configuration")]
      [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.POSITIVE_VALUE)]
      public double BoltHoleDiameter
      {
         // Shares its visibility rule with BoltCount.
         get { return mConfig.BoltHoleDiameter; }
         set
         {
            mTemplate = null;
            // Doubles are compared through DoubleUtility.Equals rather than the != used for enums,
            // integers and booleans, so that helper decides whether a value counts as unchanged.
            if (!DoubleUtility.Equals(mConfig.BoltHoleDiameter, value))
            {
               UpdateTemplate();
               mTemplate.Configuration = mConfig.WithBoltHoleDiameter(value);
            }
         }
      }


      [Description("Use this option to indicate that a glued laminated timber member has multiple-piece\r\nlaminations that have not been edge glued.  This may determine which shear stress \r\nvalue is chosen from Table 5B.")]
      [BooleanText("Yes", "No")]
      [DisplayName("Multi-piece Lams")]
      [Category("Configuration")]
      public bool MultiPieceLams
      {
         // Stored as HasMultiPieceLams on the configuration, so it is replaced through
         // WithMultiPieceLams like the bolt settings.
         get { return mConfig.HasMultiPieceLams; }
         set
         {
            mTemplate = null;
            if (mConfig.HasMultiPieceLams != value)
            {
               UpdateTemplate();
               // Replaces the template's Configuration with the original configuration plus this
               // one flag.
               mTemplate.Configuration = mConfig.WithMultiPieceLams(value);
            }
         }
      }

      [Description("This option allows you to specify whether a bending member is simply supported, continuous, \r\nor cantilevered.  Your choice here will affect the effective length (le) used in the calculation \r\nof the Beam Stability Factor, CL.  See NDS Table 3.3.3..")]
      [DisplayName("Beam Type")]
      [Category("Beam")]
      public WoodBeamType BeamType
      {
         // BeamType sits directly on the builder, so the template field is set without a With
         // call.
         get { return mOriginal.BeamType; }
         set
         {
            mTemplate = null;
            if (mOriginal.BeamType != value)
            {
               UpdateTemplate();
               mTemplate.BeamType = value;
            }
         }
      }

      [DisplayName("Loading Pattern")]
      [Description("Specifies how a bending member is loaded.  Your selection here will affect the effective \r\nlength (le) used in the calculation of the Beam Stability Factor, CL.  See NDS Table 3.3.3.")]
      [Category("Beam")]
      public LoadingPattern LoadingPattern
      {
         // LoadingPattern is likewise a plain builder field.
         get { return mOriginal.LoadingPattern; }
         set
         {
            mTemplate = null;
            if (mOriginal.LoadingPattern != value)
            {
               UpdateTemplate();
               mTemplate.LoadingPattern = value;
            }
         }
      }

      [DisplayName("Tension Flange On Bottom?")]
      [Category("Beam")]
      [BooleanText("Yes", "No")]
      [Description("Is the tension flange/side of the beam on the bottom (geometric -y face) of the member?\r\nImportant: this refers to the shape's XY coordinate system, not the member's YZ system.\r\nCheck the allowable stress in the design report to verify your setting.")]
      public bool TensionFlangeOnBottom
      {
         // Read straight from the builder.
         get { return mOriginal.TensionFlangeOnBottom; }
         set
         {
            mTemplate = null;
            // Compares against this property's own getter, which reads mOriginal, so it acts the
            // same as comparing mOriginal directly.
            if (TensionFlangeOnBottom != value)
            {
               UpdateTemplate();
               mTemplate.TensionFlangeOnBottom = value;
            }
         }
      }

      [BooleanText("Yes", "No")]
      [Description("This option allows you to set the length between inflection points to be used at all sections along the beam.\r\nThis may be necessary in cases where the length between inflection points extends beyond the endpoint(s) of a model member.  \r\nThis option is only used when calculating CV for glued laminated timber members.")]
      [DisplayName("Override Lbi?")]
      [Category("Beam")]
      public bool OverrideLbi
      {
         // A null Lbi on the builder means no override. The flag is derived, not stored, and both
         // the Lbi getter and Visible use the same null test.
         get { return mOriginal.Lbi != null; }
         set
         {
            mTemplate = null;
            if (OverrideLbi != value)
            {
               UpdateTemplate();
               // Turning the override on seeds Lbi with 0.1, the same default the Lbi getter
               // reports; turning it off stores null, which also hides the Lbi field.
               mTemplate.Lbi = value ? 0.1 : (double?)null;
            }
         }
      }

      [Description("The length between inflection points to be used at all sections along the beam.  \r\nThis may be necessary in cases where the length between inflection points extends beyond the endpoint(s) of a model member.  \r\nThis option is only used when calculating CV for glued laminated timber members.")]
      [DisplayName("Lbi")]
      [Category("Beam")]
      [Units(ETUnit.LENGTH_LARGE_UNIT, ETUnitRange.POSITIVE_VALUE)]
      public double Lbi
      {
         // Reports 0.1 while no override is stored, matching the seed written by OverrideLbi.
         get { return mOriginal.Lbi ?? 0.1; }
         set
         {
            mTemplate = null;
            // Compares with the getter, so with no override stored a set to 0.1 counts as
            // unchanged and builds no template. Any other value is stored and so also makes
            // OverrideLbi true in the template. Example: Lbi null, set 3.0 gives a template with
            // Lbi 3.0.
            if (!DoubleUtility.Equals(Lbi, value))
            {
               UpdateTemplate();
               // The double is stored into the nullable field, so a set here always leaves Lbi
               // non-null in the template.
               mTemplate.Lbi = value;
            }
         }
      }

      [DisplayName("End Notch Type")]
      [Category("Beam")]
      [Description("Indicates whether or not the beam has end notches.  Refer to NDS 3.4.3.2 for information regarding shear strength effects.")]
      public NotchType EndNotchType
      {
         get
         {
            // Also chooses which notch fields Visible shows: depth for compression face or tension
            // face notches, offset only for compression face.
            return mConfig.NotchType;
         }
         set
         {
            mTemplate = null;
            if (mConfig.NotchType != value)
            {
               UpdateTemplate();
               // Only the notch type changes; the original notch depth and offset are kept in the
               // new configuration.
               mTemplate.Configuration = mConfig.WithNotchType(value);
            }
         }
      }

      [Description("Specify the notch depth.  Refer to NDS 3.4.3.2.  The depth dn in Figure 3D is the total depth minus this entered value.")]
      [DisplayName("Notch Depth")]
      [Category("Beam")]
      [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
      public double NotchDepth
      {
         // Visible only for compression face and tension face notches.
         get { return mConfig.NotchDepth; }
         set
         {
            mTemplate = null;
            if (!DoubleUtility.Equals(mConfig.NotchDepth, value))
            {
               UpdateTemplate();
               // Replaced through WithNotchDepth on the original configuration.
               mTemplate.Configuration = mConfig.WithNotchDepth(value);
            }
         }
      }

      [Description("Specify the notch offset.  Refer to NDS Figure 3E.  The value entered is the e dimension shown in NDS Figure 3D.")]
      [DisplayName("Notch Offset, e")]
      [Category("Beam")]
      [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
      public double NotchOffset
      {
         // Visible only for compression face notches.
         get { return mConfig.NotchOffset; }
         set
         {
            mTemplate = null;
            if (!DoubleUtility.Equals(mConfig.NotchOffset, value))
            {
               UpdateTemplate();
               // Replaced through WithNotchOffset on the original configuration.
               mTemplate.Configuration = mConfig.WithNotchOffset(value);
            }
         }
      }

      [Description("The length of bearing at the start of the member.")]
      [DisplayName("Bearing length at start")]
      [Category("Beam")]
      [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
      public double BearingLengthStart
      {
         // A plain double on the builder, compared with DoubleUtility.Equals.
         get { return mOriginal.BearingLengthStart; }
         set
         {
            mTemplate = null;
            if (!DoubleUtility.Equals(mOriginal.BearingLengthStart, value))
            {
               UpdateTemplate();
               // Written directly to the template builder.
               mTemplate.BearingLengthStart = value;
            }
         }
      }

      [Description("The length of bearing at the end of the member.")]
      [DisplayName("Bearing length at end")]
      [Category("Beam")]
      [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.NOT_NEGATIVE_VALUE)]
      public double BearingLengthEnd
      {
         // Mirrors BearingLengthStart for the other end of the member.
         get { return mOriginal.BearingLengthEnd; }
         set
         {
            mTemplate = null;
            if (!DoubleUtility.Equals(mOriginal.BearingLengthEnd, value))
            {
               UpdateTemplate();
               // Written directly to the template builder.
               mTemplate.BearingLengthEnd = value;
            }
         }
      }

      [BooleanText("Yes", "No")]
      [DisplayName("Check bearing at start?")]
      [Description("Should the design members be checked for bearing perpendicular to the grain at the start of the member?")]
      [Category("Beam")]
      public bool CheckBearingAtStart
      {
         get
         {
            // Either this check or CheckBearingAtEnd being on makes the BearingForceIsVy direction
            // visible.
            return mOriginal.CheckBearingAtStart;
         }
         set
         {
            mTemplate = null;
            if (CheckBearingAtStart != value)
            {
               UpdateTemplate();
               // Written directly to the template builder.
               mTemplate.CheckBearingAtStart = value;
            }
         }
      }

      [BooleanText("Yes", "No")]
      [DisplayName("Check bearing at end?")]
      [Description("Should the design members be checked for bearing perpendicular to the grain at the end of the member?")]
      [Category("Beam")]
      public bool CheckBearingAtEnd
      {
         get
         {
            // Shares the direction-visibility rule with CheckBearingAtStart.
            return mOriginal.CheckBearingAtEnd;
         }
         set
         {
            mTemplate = null;
            if (CheckBearingAtEnd != value)
            {
               UpdateTemplate();
               // Written directly to the template builder.
               mTemplate.CheckBearingAtEnd = value;
            }
         }
      }

      [StringComboBox]
      [DisplayName("Bearing force direction")]
      [Description("The member force direction to use for bearing checks.")]
      [Category("Beam")]
      public string BearingForceIsVy
      {
         // The stored flag is boolean but shown as text for a string combo box: true becomes "Vy"
         // and false becomes "Vz".
         get { return mOriginal.BearingForceIsVy ? "Vy" : "Vz"; }
         set
         {
            mTemplate = null;
            // Compares the new text with the current text. Example: with the flag stored as true,
            // setting "Vz" differs and stores false. Setting "vy" in lower case also differs and
            // stores false, because the match below is exact.
            if (BearingForceIsVy != value)
            {
               UpdateTemplate();
               // Only the exact text "Vy" gives true; every other string, including null, gives
               // false.
               mTemplate.BearingForceIsVy = "Vy" == value;
            }
         }
      }

      [Description("Calculate the critical shear \"@ d\" from the face of the supporting member?\r\nIf Yes, locations between the face of the support and \"d\" are not checked for shear. See NDS 3.4.3.1(a)")]
      [DisplayName("Shear @ d from start?")]
      [Category("Beam")]
      [BooleanText("Yes", "No")]
      public bool ShearAtDFromStart
      {
         get
         {
            // Stored as CalcStartShearAtD on the builder.
            return mOriginal.CalcStartShearAtD;
         }
         set
         {
            mTemplate = null;
            if (mOriginal.CalcStartShearAtD != value)
            {
               UpdateTemplate();
               // Written directly to the template builder.
               mTemplate.CalcStartShearAtD = value;
            }
         }
      }

      [Description("Calculate the critical shear \"@ d\" from the face of the supporting member?\r\nIf Yes, locations between the face of the support and \"d\" are not checked for shear. See NDS 3.4.3.1(a)")]
      [DisplayName("Shear @ d from end?")]
      [Category("Beam")]
      [BooleanText("Yes", "No")]
      public bool ShearAtDFromEnd
      {
         get
         {
            // Stored as CalcEndShearAtD on the builder.
            return mOriginal.CalcEndShearAtD;
         }
         set
         {
            mTemplate = null;
            if (mOriginal.CalcEndShearAtD != value)
            {
               UpdateTemplate();
               // Written directly to the template builder.
               mTemplate.CalcEndShearAtD = value;
            }
         }
      }

      /// <summary>
      /// Re-read from mOriginal on each access, so every C-factor getter and every With call below
      /// starts from the original CData. Edits are never stacked on top of a pending template.
      /// </summary>
      private CData cData { get { return mOriginal.CData; } }

      [Description("Select the service moisture condition, which will influence the \r\nWet Service Factor (CM) and the Temperature Factor (Ct).")]
      [DisplayName("Moisture Condition")]
      [Category("C-Factors")]
      public WoodMoisture MoistureCondition
      {
         get
         {
            // Read from the original CData.
            return cData.MoistureCondition;
         }
         set
         {
            mTemplate = null;
            if (cData.MoistureCondition != value)
            {
               UpdateTemplate();
               // WithMoisture returns a CData that replaces the template's CData whole, with every
               // other field taken from the original.
               mTemplate.CData = cData.WithMoisture(value);
            }
         }
      }

      [Description("Specify the extreme temperature conditions which will influence the Temperature Factor (Ct).  See NDS 2.3.3.")]
      [DisplayName("Temp. Range")]
      [Category("C-Factors")]
      public WoodTemp TempRange
      {
         // Read from the original CData.
         get { return cData.Temperature; }
         set
         {
            mTemplate = null;
            if (cData.Temperature != value)
            {
               UpdateTemplate();
               // Replaces the template's CData with the original one plus the new temperature.
               mTemplate.CData = cData.WithTemperature(value);
            }
         }
      }

      [Description("Select how to use the Wet Service Factor, CM.  Reference design values are based on the moisture service conditions\r\nspecified in NDS 4.1.4 (sawn lumber) or 5.1.4 (glulam).  Note that by overriding this factor you cause the overridden\r\nvalue to apply for checks made at every location on every member for every load case.  Some factors might otherwise\r\nhave various different values calculated, so think carefully before deciding to override the factor.")]
      [DisplayName("Wet Service Factor, CM")]
      [Category("C-Factors")]
      public CFactorOption CMOption
      {
         // The option is read from the CFactorInfo stored for CM; see GetCFactorUseOption.
         get { return GetCFactorUseOption(CFactor.CM); }
         set
         {
            mTemplate = null;
            if (GetCFactorUseOption(CFactor.CM) != value)
            {
               UpdateTemplate();
               // CFactorUsingOption maps the chosen option to a CFactorInfo. Choosing Override
               // resets the stored CM value to 1, because that case goes through OverrideCFactor.
               mTemplate.CData = CFactorUsingOption(CFactor.CM, value);
            }
         }
      }

      [Description("The value you wish to set for the wet service factor, CM.")]
      [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      [DisplayName(" CM")]
      [Category("C-Factors")]
      public double CM
      {
         // Returns 1 when no value is stored for CM. The field is visible only while CM is
         // overridden.
         get { return GetCFactorValue(CFactor.CM); }
         set
         {
            mTemplate = null;
            // AreEqual compares against that same default. Example: with no value stored for CM
            // the getter gives 1, so setting 1 builds nothing, while setting 0.9 stores
            // CFactorInfo.Override(0.9) for CM.
            if (!AreEqual(CFactor.CM, value))
            {
               UpdateTemplate();
               // Writing a value always stores an Override CFactorInfo for the factor, not a plain
               // number.
               mTemplate.CData = SetOverriddenCFactor(CFactor.CM, value);
            }
         }
      }

      [Description("Select how to use the Temperature Factor, Ct.  When structural members will experience sustained exposure to elevated\r\ntemperatures, reference design values should be multiplied by Ct, specified inNDS 2.3.3.  Note that by overriding this \r\nfactor you cause the overridden value to apply for checks made at every location on every member for every load case.  \r\nSome factors might otherwise have various different values calculated, so think carefully before deciding to override the factor.")]
      [DisplayName("Temperature Factor, Ct")]
      [Category("C-Factors")]
      public CFactorOption CtempOption
      {
         // Ct follows the same option pattern as CM, keyed by CFactor.Ctemp.
         get { return GetCFactorUseOption(CFactor.Ctemp); }
         set
         {
            mTemplate = null;
            if (GetCFactorUseOption(CFactor.Ctemp) != value)
            {
               UpdateTemplate();
               // As with CM, choosing Override here stores 1 as the starting value.
               mTemplate.CData = CFactorUsingOption(CFactor.Ctemp, value);
            }
         }
      }

      [Description("The value you wish to set for the temperature factor, Ct.")]
      [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      [DisplayName(" Ct")]
      [Category("C-Factors")]
      public double Ctemp
      {
         // Returns 1 when no value is stored; visible only while Ctemp is overridden.
         get { return GetCFactorValue(CFactor.Ctemp); }
         set
         {
            mTemplate = null;
            if (!AreEqual(CFactor.Ctemp, value))
            {
               UpdateTemplate();
               // Stores an Override entry for Ctemp in a CData built from the original.
               mTemplate.CData = SetOverriddenCFactor(CFactor.Ctemp, value);
            }
         }
      }

      [DisplayName("Incising Factor, Ci")]
      [Description("Select how to use the Incising Factor (Ci) for the members in the design group.  If the factor is set\r\nto 'Override', the incising criteria listed in NDS 4.3.8 is assumed to be met and the value will be used\r\nat every location, for every member and every load case.  Calculated Ci factors might otherwise vary.")]
      [Category("C-Factors")]
      public CFactorOption CincisingOption
      {
         // Same option pattern as CM, keyed by CFactor.Cincising.
         get { return GetCFactorUseOption(CFactor.Cincising); }
         set
         {
            mTemplate = null;
            if (GetCFactorUseOption(CFactor.Cincising) != value)
            {
               UpdateTemplate();
               // Choosing Override stores Override(1) for Cincising.
               mTemplate.CData = CFactorUsingOption(CFactor.Cincising, value);
            }
         }
      }

      [Description("The value to use for the incising factor, Ci.")]
      [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      [DisplayName(" Ci")]
      [Category("C-Factors")]
      public double Cincising
      {
         // Returns 1 when no value is stored; visible only while Cincising is overridden.
         get { return GetCFactorValue(CFactor.Cincising); }
         set
         {
            mTemplate = null;
            if (!AreEqual(CFactor.Cincising, value))
            {
               UpdateTemplate();
               // Stores an Override entry for Cincising.
               mTemplate.CData = SetOverriddenCFactor(CFactor.Cincising, value);
            }
         }
      }

      [Description("Select how to use the Repetitive Factor (Cr) for the members in the design group.\r\nWhen set to Calculate, the repetitive factor will be uses per NDS 4.3.9.\r\nThis option is only available for visually and mechanically graded dimension lumber.")]
      [DisplayName("Repetitive Member Factor, Cr")]
      [Category("C-Factors")]
      public CFactorOption CrOption
      {
         // Same option pattern, keyed by CFactor.Cr.
         get { return GetCFactorUseOption(CFactor.Cr); }
         set
         {
            mTemplate = null;
            if (GetCFactorUseOption(CFactor.Cr) != value)
            {
               UpdateTemplate();
               // Choosing Override stores Override(1) for Cr.
               mTemplate.CData = CFactorUsingOption(CFactor.Cr, value);
            }
         }
      }

      [Description("The value to use for the repetitive member factor, Cr.")]
      [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      [DisplayName(" Cr")]
      [Category("C-Factors")]
      public double Cr
      {
         // Returns 1 when no value is stored; visible only while Cr is overridden.
         get { return GetCFactorValue(CFactor.Cr); }
         set
         {
            mTemplate = null;
            if (!AreEqual(CFactor.Cr, value))
            {
               UpdateTemplate();
               // Stores an Override entry for Cr.
               mTemplate.CData = SetOverriddenCFactor(CFactor.Cr, value);
            }
         }
      }

      [Description("Select how to use the Buckling Stiffness Factor (CT) for the members in the design group. \r\nThis option is only available for visually and mechanically graded dimension lumber \r\nand assumes the members meet the criteria listed in NDS 4.4.2.1.")]
      [DisplayName("Buckling Stiffness Factor, CT")]
      [Category("C-Factors")]
      public CFactorOption CTOption
      {
         // The CT option also controls whether the KM field is shown; KM appears only when this is
         // Calculate.
         get { return GetCFactorUseOption(CFactor.CT); }
         set
         {
            mTemplate = null;
            if (GetCFactorUseOption(CFactor.CT) != value)
            {
               UpdateTemplate();
               // Choosing Override here both stores Override(1) for CT and, through Visible, hides
               // KM.
               mTemplate.CData = CFactorUsingOption(CFactor.CT, value);
            }
         }
      }

      [Description("The value to use for the buckling stiffness factor, CT.")]
      [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      [DisplayName(" CT")]
      [Category("C-Factors")]
      public double CT
      {
         // Returns 1 when no value is stored; visible only while CT is overridden.
         get { return GetCFactorValue(CFactor.CT); }
         set
         {
            mTemplate = null;
            if (!AreEqual(CFactor.CT, value))
            {
               UpdateTemplate();
               // Stores an Override entry for CT.
               mTemplate.CData = SetOverriddenCFactor(CFactor.CT, value);
            }
         }
      }

      [Description("Select how to use the Bearing Area Factor (Cb) for the members in the design group, per NDS 3.10.4.")]
      [DisplayName("Bearing Area Factor, Cb")]
      [Category("C-Factors")]
      public CFactorOption CbOption
      {
         // Same option pattern, keyed by CFactor.Cb.
         get { return GetCFactorUseOption(CFactor.Cb); }
         set
         {
            mTemplate = null;
            if (GetCFactorUseOption(CFactor.Cb) != value)
            {
               UpdateTemplate();
               // Choosing Override stores Override(1) for Cb.
               mTemplate.CData = CFactorUsingOption(CFactor.Cb, value);
            }
         }
      }

      [Description("The value to use for the bearing area factor, Cb.")]
      [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      [DisplayName(" Cb")]
      [Category("C-Factors")]
      public double Cb
      {
         // Returns 1 when no value is stored; visible only while Cb is overridden.
         get { return GetCFactorValue(CFactor.Cb); }
         set
         {
            mTemplate = null;
            if (!AreEqual(CFactor.Cb, value))
            {
               UpdateTemplate();
               // Stores an Override entry for Cb.
               mTemplate.CData = SetOverriddenCFactor(CFactor.Cb, value);
            }
         }
      }

      [DisplayName(" KM Value")]
      [Description("KM is a parameter used in calculating the buckling stiffness factor. KM = 2300 for wood seasoned \r\nto 19% moisture content or less at the time of plywood attachment. KM = 1200 for unseasoned or \r\npartially seasoned wood at the time of plywood attachment. See NDS 4.4.2.1.")]
      [Category("C-Factors")]
      public WoodKM KM
      {
         // Only visible while the CT option is Calculate; see Visible.
         get { return cData.KM; }
         set
         {
            mTemplate = null;
            if (cData.KM != value)
            {
               UpdateTemplate();
               // WithKM replaces only KM in a CData built from the original.
               mTemplate.CData = cData.WithKM(value);
            }
         }
      }

      [Description("Should the slenderness limit be increased to 75 when considering the Column Stability Factor, Cp.\r\nSee NDS 3.7.1.4")]
      [DisplayName("Slenderness Limit Increase")]
      [Category("C-Factors")]
      [BooleanText("Yes", "No")]
      public bool SlendernessLimitIncrease
      {
         // Read from the original CData.
         get { return cData.SlendernessLimitIncrease; }
         set
         {
            mTemplate = null;
            if (SlendernessLimitIncrease != value)
            {
               UpdateTemplate();
               // Compared through the property getter, which reads cData, then replaced through
               // WithSlendernessLimitIncrease.
               mTemplate.CData = cData.WithSlendernessLimitIncrease(value);
            }
         }
      }

      [Description("Enter a Curvature Factor to use adjust the Reference Design Bending Value, Fb, for glued laminated beams only.\r\nThe value entered here will apply for checks made at every location on every member for every load case.\r\nThink carefully before setting this to a value other than 1.0.")]
      [DisplayName("Curvature Factor, Cc")]
      [Category("C-Factors")]
      [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      public double Cc
      {
         // Cc has no option or override switch here. It reads 1 when no value is stored, and
         // Visible passes it to the base.
         get { return GetCFactorValue(CFactor.Cc); }
         set
         {
            mTemplate = null;
            // Because the comparison uses the default of 1, setting Cc to 1 while nothing is
            // stored builds no template.
            if (!AreEqual(CFactor.Cc, value))
            {
               UpdateTemplate();
               // Any other value stores an Override entry for Cc.
               mTemplate.CData = SetOverriddenCFactor(CFactor.Cc, value);
            }
         }
      }

      [Description("Indicate what type of treatment this pole/pile has.  This affects the condition treatment factor, Cct.")]
      [DisplayName("Pole/Pile Treatment")]
      [Category("C-Factors")]
      public ConditionTreatment Treatment
      {
         // Stored as ConditionTreatment on the builder.
         get { return mOriginal.ConditionTreatment; }
         set
         {
            mTemplate = null;
            if (mOriginal.ConditionTreatment != value)
            {
               UpdateTemplate();
               // Written directly to the template builder.
               mTemplate.ConditionTreatment = value;
            }
         }
      }

      [Description("Indicate how many piles are in a group sharing load.  This affects the load sharing factor, Cls.")]
      [DisplayName("Pole/Pile Group Count")]
      [Category("C-Factors")]
      [IntValueRange(1, false)]
      public int PoleGroupCount
      {
         // Stored as PolePileGroupCount on the builder.
         get { return mOriginal.PolePileGroupCount; }
         set
         {
            mTemplate = null;
            if (mOriginal.PolePileGroupCount != value)
            {
               UpdateTemplate();
               // Written directly to the template builder.
               mTemplate.PolePileGroupCount = value;
            }
         }
      }

      [Description("Checking this option allows you to override the size factor, CF.  Used when conditions meet those \r\nspecified in NDS 4.3.6.  Note that by overriding this factor you cause the overridden value to apply \r\nfor checks made at every location on every member for every load case.  Some factors might otherwise \r\nhave various different values calculated, so think carefully before deciding to override the factor.")]
      [DisplayName("Override CF")]
      [Category("Overrides")]
      [BooleanText("Yes", "No")]
      public bool OverrideCF
      {
         // The flag is derived from CData through IsOverride rather than stored separately, so it
         // follows whatever CFactorInfo is kept for CF.
         get { return IsOverride(CFactor.CF); }
         set
         {
            mTemplate = null;
            if (IsOverride(CFactor.CF) != value)
            {
               UpdateTemplate();
               // OverrideCFactor stores Override(1) when turned on and Calculate when turned off.
               // Switching off therefore never yields Ignore, and an earlier override value is
               // replaced by 1 when the override is switched back on.
               mTemplate.CData = OverrideCFactor(CFactor.CF, value);
            }
         }
      }

      [Description("The value you wish to set for the size factor, CF.")]
      [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      [DisplayName("CF")]
      [Category("Overrides")]
      public double CF
      {
         // Returns 1 when no value is stored; visible only while CF is overridden.
         get { return GetCFactorValue(CFactor.CF); }
         set
         {
            mTemplate = null;
            if (!AreEqual(CFactor.CF, value))
            {
               UpdateTemplate();
               // Stores an Override entry for CF, so entering a value also makes OverrideCF true
               // in the template.
               mTemplate.CData = SetOverriddenCFactor(CFactor.CF, value);
            }
         }
      }

      [Description("Checking this option allows you to override the stress interaction factor, CI.  Used for tapered \r\nglulam members, specified in NDS 5.3.9.  Note that by overriding this factor you cause the overridden \r\nvalue to apply for checks made at every location on every member for every load case.  Some factors \r\nmight otherwise have various different values calculated, so think carefully before deciding to override \r\nthe factor.")]
      [DisplayName("Override CI")]
      [Category("Overrides")]
      [BooleanText("Yes", "No")]
      public bool OverrideCI
      {
         get { return IsOverride(CFactor.CI); }
         set
         {
            mTemplate = null;
            if (IsOverride(CFactor.CI) != value)
            {
               UpdateTemplate();
               // Same helper as OverrideCF: on gives Override(1), off gives Calculate.
               mTemplate.CData = OverrideCFactor(CFactor.CI, value);
            }
         }
      }

      [Description("The value you wish to set for the stress interaction factor, CI.")]
      [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      [DisplayName("CI")]
      [Category("Overrides")]
      public double CI
      {
         get { return GetCFactorValue(CFactor.CI); }
         set
         {
            mTemplate = null;
            if (!AreEqual(CFactor.CI, value))
            {
               UpdateTemplate();
               // Stores an Override entry for CI.
               mTemplate.CData = SetOverriddenCFactor(CFactor.CI, value);
            }
         }
      }

      [Description("Checking this option allows you to override the Beam Stability Factor, CL.  Used for reference bending \r\ndesign values, Fb, specified in NDS 3.3.3.  Note that by overriding this factor you cause the overridden \r\nvalue to apply for checks made at every location on every member for every load case.  Some factors might \r\notherwise have various different values calculated, so think carefully before deciding to override the factor.")]
      [DisplayName("Override CL")]
      [Category("Overrides")]
      [BooleanText("Yes", "No")]
      public bool OverrideCL
      {
         get { return IsOverride(CFactor.CL); }
         set
         {
            mTemplate = null;
            if (IsOverride(CFactor.CL) != value)
            {
               UpdateTemplate();
               // On gives Override(1) for CL, off gives Calculate.
               mTemplate.CData = OverrideCFactor(CFactor.CL, value);
            }
         }
      }

      [Description("The value you wish to set for the Beam Stability Factor, CL.")]
      [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      [DisplayName("CL")]
      [Category("Overrides")]
      public double CL
      {
         get { return GetCFactorValue(CFactor.CL); }
         set
         {
            mTemplate = null;
            if (!AreEqual(CFactor.CL, value))
            {
               UpdateTemplate();
               // Stores an Override entry for CL.
               mTemplate.CData = SetOverriddenCFactor(CFactor.CL, value);
            }
         }
      }

      [Description("Checking this option allows you to override the column stability factor, CP.  Used for reference design \r\nvalues parallel to grain, Fc, specified in NDS 3.7.  Note that by overriding this factor you cause the \r\noverridden value to apply for checks made at every location on every member for every load case.  Some \r\nfactors might otherwise have various different values calculated, so think carefully before deciding to \r\noverride the factor.")]
      [DisplayName("Override CP")]
      [Category("Overrides")]
      [BooleanText("Yes", "No")]
      public bool OverrideCP
      {
         get { return IsOverride(CFactor.CP); }
         set
         {
            mTemplate = null;
            if (IsOverride(CFactor.CP) != value)
            {
               UpdateTemplate();
               // On gives Override(1) for CP, off gives Calculate.
               mTemplate.CData = OverrideCFactor(CFactor.CP, value);
            }
         }
      }

      [Description("The value you wish to set for the column stability factor, CP.")]
      [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      [DisplayName("CP")]
      [Category("Overrides")]
      public double CP
      {
         get { return GetCFactorValue(CFactor.CP); }
         set
         {
            mTemplate = null;
            if (!AreEqual(CFactor.CP, value))
            {
               UpdateTemplate();
               mTemplate.CData = SetOverriddenCFactor(CFactor.CP, value);
            }
         }
      }

      [Description("Checking this option allows you to override the volume factor, CV.  Used when structural glulam or structural composite lumber members \r\nare loaded in bending about the x-x axis, specified in NDS 5.3.6.  Note that by overriding this factor you \r\ncause the overridden value to apply for checks made at every location on every member for every load case.  \r\nSome factors might otherwise have various different values calculated, so think carefully before deciding \r\nto override the factor.")]
      [DisplayName("Override CV")]
      [Category("Overrides")]
      [BooleanText("Yes", "No")]
      public bool OverrideCV
      {
         get { return IsOverride(CFactor.CV); }
         set
         {
            mTemplate = null;
            if (IsOverride(CFactor.CV) != value)
            {
               UpdateTemplate();
               // On gives Override(1) for CV, off gives Calculate.
               mTemplate.CData = OverrideCFactor(CFactor.CV, value);
            }
         }
      }

      [Description("The value you wish to set for the volume factor, CV.")]
      [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      [DisplayName("CV")]
      [Category("Overrides")]
      public double CV
      {
         get { return GetCFactorValue(CFactor.CV); }
         set
         {
            mTemplate = null;
            if (!AreEqual(CFactor.CV, value))
            {
               UpdateTemplate();
               mTemplate.CData = SetOverriddenCFactor(CFactor.CV, value);
            }
         }
      }

      [Description("Checking this option allows you to override the critical section factor, Ccs.  Compression design \r\nvalues for piles and poles are based on the strength at the tip.  The increase for location of critical \r\nsection shall not exceed 10% (Ccs<= 1.10), specified in NDS 6.3.9.  Note that by overriding this factor \r\nyou cause the overridden value to apply for checks made at every location on every member for every load \r\ncase.  Some factors might otherwise have various different values calculated, so think carefully before \r\ndeciding to override the factor.")]
      [DisplayName("Override Ccs")]
      [Category("Overrides")]
      [BooleanText("Yes", "No")]
      public bool OverrideCcs
      {
         get { return IsOverride(CFactor.Ccs); }
         set
         {
            mTemplate = null;
            if (IsOverride(CFactor.Ccs) != value)
            {
               UpdateTemplate();
               // On gives Override(1) for Ccs, off gives Calculate.
               mTemplate.CData = OverrideCFactor(CFactor.Ccs, value);
            }
         }
      }

      [Description("The value you wish to set for the critical section factor, Ccs.")]
      [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      [DisplayName("Ccs")]
      [Category("Overrides")]
      public double Ccs
      {
         get { return GetCFactorValue(CFactor.Ccs); }
         set
         {
            mTemplate = null;
            if (!AreEqual(CFactor.Ccs, value))
            {
               UpdateTemplate();
               mTemplate.CData = SetOverriddenCFactor(CFactor.Ccs, value);
            }
         }
      }

      [Description("Checking this option allows you to override the condition treatment factor, Cct.  This factor is applied \r\nto piles and poles if conditioning other than air-dried was used prior to treatment, specified in NDS 6.3.5.  \r\nNote that by overriding this factor you cause the overridden value to apply for checks made at every location \r\non every member for every load case.  Some factors might otherwise have various different values calculated, \r\nso think carefully before deciding to override the factor.")]
      [DisplayName("Override Cct")]
      [Category("Overrides")]
      [BooleanText("Yes", "No")]
      public bool OverrideCct
      {
         get { return IsOverride(CFactor.Cct); }
         set
         {
            mTemplate = null;
            if (IsOverride(CFactor.Cct) != value)
            {
               UpdateTemplate();
               // On gives Override(1) for Cct, off gives Calculate.
               mTemplate.CData = OverrideCFactor(CFactor.Cct, value);
            }
         }
      }

      [Description("The value you wish to set for the condition treatment factor, Cct.")]
      [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      [DisplayName("Cct")]
      [Category("Overrides")]
      public double Cct
      {
         get { return GetCFactorValue(CFactor.Cct); }
         set
         {
            mTemplate = null;
            if (!AreEqual(CFactor.Cct, value))
            {
               UpdateTemplate();
               mTemplate.CData = SetOverriddenCFactor(CFactor.Cct, value);
            }
         }
      }

      [Description("Checking this option allows you to override the flat use factor, Cfu.  Used when sawn lumber 2 to 4 \r\nin. thick is loaded on the wide face, specified in NDS 4.3.7.  Note that by overriding this factor you \r\ncause the overridden value to apply for checks made at every location on every member for every load case.  \r\nSome factors might otherwise have various different values calculated, so think carefully before deciding \r\nto override the factor.")]
      [DisplayName("Override Cfu")]
      [Category("Overrides")]
      [BooleanText("Yes", "No")]
      public bool OverrideCfu
      {
         get { return IsOverride(CFactor.Cfu); }
         set
         {
            mTemplate = null;
            if (IsOverride(CFactor.Cfu) != value)
            {
               UpdateTemplate();
               // On gives Override(1) for Cfu, off gives Calculate.
               mTemplate.CData = OverrideCFactor(CFactor.Cfu, value);
            }
         }
      }

      [Description("The value you wish to set for the flat use factor, Cfu.")]
      [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      [DisplayName("Cfu")]
      [Category("Overrides")]
      public double Cfu
      {
         get { return GetCFactorValue(CFactor.Cfu); }
         set
         {
            mTemplate = null;
            if (!AreEqual(CFactor.Cfu, value))
            {
               UpdateTemplate();
               mTemplate.CData = SetOverriddenCFactor(CFactor.Cfu, value);
            }
         }
      }

      [Description("Checking this option allows you to override the load sharing factor, Cls.  For piles, reference design \r\nvalues are based on single piles.  If multiple piles are connected by force distributing elements so that \r\nthe pile group deforms as a single element, this factor is used, specified in NDS 6.3.11.  Note that by \r\noverriding this factor you cause the overridden value to apply for checks made at every location on every \r\nmember for every load case.  Some factors might otherwise have various different values calculated, so think \r\ncarefully before deciding to override the factor.")]
      [DisplayName("Override Cls")]
      [Category("Overrides")]
      [BooleanText("Yes", "No")]
      public bool OverrideCls
      {
         get { return IsOverride(CFactor.Cls); }
         set
         {
            mTemplate = null;
            if (IsOverride(CFactor.Cls) != value)
            {
               UpdateTemplate();
               // On gives Override(1) for Cls, off gives Calculate.
               mTemplate.CData = OverrideCFactor(CFactor.Cls, value);
            }
         }
      }

      [Description("The value you wish to set for the load sharing factor, Cls.")]
      [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      [DisplayName("Cls")]
      [Category("Overrides")]
      public double Cls
      {
         get { return GetCFactorValue(CFactor.Cls); }
         set
         {
            mTemplate = null;
            if (!AreEqual(CFactor.Cls, value))
            {
               UpdateTemplate();
               mTemplate.CData = SetOverriddenCFactor(CFactor.Cls, value);
            }
         }
      }

      [Description("Checking this option allows you to override the shear reduction factor, Cvr.  Used for the design of \r\nnon-prismatic members, members subject to impact or cyclic loading, members at notches, or members at \r\nconnections, specified in NDS 5.3.10.  Note that by overriding this factor you cause the overridden value \r\nto apply for checks made at every location on every member for every load case.  Some factors might otherwise \r\nhave various different values calculated, so think carefully before deciding to override the factor.")]
      [DisplayName("Override Cvr")]
      [Category("Overrides")]
      [BooleanText("Yes", "No")]
      public bool OverrideCvr
      {
         get { return IsOverride(CFactor.Cvr); }
         set
         {
            mTemplate = null;
            if (IsOverride(CFactor.Cvr) != value)
            {
               UpdateTemplate();
               // On gives Override(1) for Cvr, off gives Calculate.
               mTemplate.CData = OverrideCFactor(CFactor.Cvr, value);
            }
         }
      }

      [Description("The value you wish to set for the shear reduction factor, Cvr.")]
      [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      [DisplayName("Cvr")]
      [Category("Overrides")]
      public double Cvr
      {
         get { return GetCFactorValue(CFactor.Cvr); }
         set
         {
            mTemplate = null;
            if (!AreEqual(CFactor.Cvr, value))
            {
               UpdateTemplate();
               // Stores an Override entry for Cvr.
               mTemplate.CData = SetOverriddenCFactor(CFactor.Cvr, value);
            }
         }
      }

      [DisplayName("Override Ft (Poles & Piles)")]
      [Description("Checking this option allows you to override the allowable stress for axial tension, Ft.")]
      [BooleanText("Yes", "No")]
      [Category("Material Overrides")]
      public bool OverrideFt
      {
         // A non-null Ft on the builder means overridden; Visible uses the same test for the Ft
         // field.
         get { return mOriginal.Ft != null; }
         set
         {
            mTemplate = null;
            if (OverrideFt != value)
            {
               UpdateTemplate();
               // Turning on seeds 1.0, matching the Ft getter's default; turning off stores null.
               mTemplate.Ft = value ? 1.0 : (double?)null;
            }
         }
      }

      [Description("The value you wish to set for the allowable stress for axial tension, Ft.")]
      [DisplayName("Ft (Poles & Piles)")]
      [Category("Material Overrides")]
      [Units(ETUnit.STRESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      public double Ft
      {
         // Reports 1.0 when no override is stored.
         get { return mOriginal.Ft ?? 1.0; }
         set
         {
            mTemplate = null;
            // Compares with the getter, so with Ft null a set to 1.0 is treated as unchanged.
            // Example: with Ft null, setting 2.5 stores 2.5, which also makes OverrideFt true in
            // the template.
            if (!DoubleUtility.Equals(Ft, value))
            {
               UpdateTemplate();
               // The double is stored into the nullable field, so the template always holds a
               // value after a set here.
               mTemplate.Ft = value;
            }
         }
      }

      [Description("Checking this option allows you to override the allowable stress for compression perpendicular to grain, Fcp.")]
      [BooleanText("Yes", "No")]
      [DisplayName("Override Fcp")]
      [Category("Material Overrides")]
      public bool OverrideFcp
      {
         // A non-null Fcp on the builder means overridden.
         get { return mOriginal.Fcp != null; }
         set
         {
            mTemplate = null;
            if (OverrideFcp != value)
            {
               UpdateTemplate();
               // Turning on seeds 1.0, matching the Fcp getter's default; turning off stores null.
               mTemplate.Fcp = value ? 1.0 : (double?)null;
            }
         }
      }

      [Description("The value you wish to set for the allowable stress for compression perpendicular to grain, Fcp.")]
      [DisplayName("Fcp")]
      [Category("Material Overrides")]
      [Units(ETUnit.STRESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
      public double Fcp
      {
         // Reports 1.0 when no override is stored.
         get { return mOriginal.Fcp ?? 1.0; }
         set
         {
            mTemplate = null;
            // Unlike Ft, the comparison is made against the stored nullable value itself, through
            // the nullable form of DoubleUtility.Equals, not against the 1.0 the getter reports.
            // How a null Fcp compares is therefore decided by that helper.
            if (!DoubleUtility.Equals(mOriginal.Fcp, (double?)value))
            {
               UpdateTemplate();
               mTemplate.Fcp = value;
            }
         }
      }

      [BooleanText("Yes", "No")]
      [DisplayName("Neglect Size Constraints?")]
      [Description("Should the Size Checks allow a Beam/Stringer material to be used with Post/Timber shapes? Ref. NDS 4.1.3.3")]
      [Category("Material Overrides")]
      public bool NeglectBeamStringerSizeConstraints
      {
         // A plain builder flag; its visibility and category handling come from the base.
         get { return mOriginal.NeglectBeamStringerSizeConstraints; }
         set
         {
            mTemplate = null;
            if (NeglectBeamStringerSizeConstraints != value)
            {
               UpdateTemplate();
               mTemplate.NeglectBeamStringerSizeConstraints = value;
            }
         }
      }

      /// <summary>
      /// Tells the editor, by property name, which name-to-enum map to use for an enum property.
      /// The strings must equal the C# property names, for example "EndNotchType" rather than its
      /// display name "End Notch Type". Names not listed fall through to the base.
      /// </summary>
      public override IReadOnlyDictionary<string, Enum> EnumConverter(string propertyName)
      {
         if (propertyName == "Specification")
            return mSpecificationMap.Value;
         if (propertyName == "BeamType")
            return mBeamTypeMap.Value;
         if (propertyName == "LoadingPattern")
            return mLoadingPatternMap.Value;
         if (propertyName == "EndNotchType")
            return mNotchTypeMap.Value;
         if (propertyName == "MoistureCondition")
            return mWoodMoistureMap.Value;
         if (propertyName == "TempRange")
            return mTempRangeMap.Value;
         if (propertyName == "KM")
            return mWoodKMMap.Value;
         if (propertyName == "Treatment")
            return mConditionTreatmentMap.Value;
         // Every C-factor option property returns the same map; a new option property would have
         // to be listed here to get it rather than the base's answer.
         if (propertyName == "CrOption")
            return mCFactorOptoinsMap.Value;
         if (propertyName == "CMOption")
            return mCFactorOptoinsMap.Value;
         if (propertyName == "CtempOption")
            return mCFactorOptoinsMap.Value;
         if (propertyName == "CincisingOption")
            return mCFactorOptoinsMap.Value;
         if (propertyName == "CTOption")
            return mCFactorOptoinsMap.Value;
         if (propertyName == "CbOption")
            return mCFactorOptoinsMap.Value;
         // Covers every enum property not listed above.
         return base.EnumConverter(propertyName);
      }

      /// <summary>
      /// Only BearingForceIsVy, which is marked StringComboBox, gets a list here. The list is
      /// created on first use and shared by every instance.
      /// </summary>
      public override IReadOnlyList<string> StringDropDownOptions(string propertyName)
      {
         if (propertyName == "BearingForceIsVy")
            return mBearingDirectionValues.Value;
         // Any other property name gets the base class's answer.
         return base.StringDropDownOptions(propertyName);
      }

      /// <summary>
      /// Every test reads mOriginal, mConfig or cData, so visibility follows the original
      /// parameters and not a pending edit in mTemplate. C-factor value fields are shown only while
      /// that factor is overridden. Unlisted names, Cc among them, go to the base.
      /// </summary>
      public override bool Visible(string propertyName, string categoryName)
      {
         // Both bolt fields depend on the same configuration flag.
         if (propertyName == "BoltCount")
            return mConfig.UseBoltHoleReduction;
         if (propertyName == "BoltHoleDiameter")
            return mConfig.UseBoltHoleReduction;
         // Example: with a compression face notch, both depth and offset are shown; with a tension
         // face notch only depth is shown; with any other notch type neither is shown.
         if (propertyName == "NotchDepth")
            return mConfig.NotchType == NotchType.CompressionFace || mConfig.NotchType == NotchType.TensionFace;
         // The offset applies only to compression face notches.
         if (propertyName == "NotchOffset")
            return mConfig.NotchType == NotchType.CompressionFace;
         if (propertyName == "CM")
            return IsOverride(CFactor.CM);
         if (propertyName == "Ctemp")
            return IsOverride(CFactor.Ctemp);
         if (propertyName == "Cincising")
            return IsOverride(CFactor.Cincising);
         if (propertyName == "Cr")
            return IsOverride(CFactor.Cr);
         if (propertyName == "CT")
            return IsOverride(CFactor.CT);
         // KM is shown only while CT is calculated, not when CT is ignored or overridden.
         if (propertyName == "KM")
            return GetCFactorUseOption(CFactor.CT) == CFactorOption.Calculate;
         if (propertyName == "Cb")
            return IsOverride(CFactor.Cb);
         if (propertyName == "CF")
            return IsOverride(CFactor.CF);
         if (propertyName == "CI")
            return IsOverride(CFactor.CI);
         if (propertyName == "CL")
            return IsOverride(CFactor.CL);
         if (propertyName == "CP")
            return IsOverride(CFactor.CP);
         if (propertyName == "CV")
            return IsOverride(CFactor.CV);
         if (propertyName == "Ccs")
            return IsOverride(CFactor.Ccs);
         if (propertyName == "Cct")
            return IsOverride(CFactor.Cct);
         if (propertyName == "Cfu")
            return IsOverride(CFactor.Cfu);
         if (propertyName == "Cls")
            return IsOverride(CFactor.Cls);
         if (propertyName == "Cvr")
            return IsOverride(CFactor.Cvr);
         // Lbi, Ft and Fcp use the same null test as their override flags.
         if (propertyName == "Lbi")
            return mOriginal.Lbi != null;
         if (propertyName == "Ft")
            return mOriginal.Ft != null;
         if (propertyName == "Fcp")
            return mOriginal.Fcp != null;
         // The direction matters only when at least one end is checked for bearing.
         if (propertyName == "BearingForceIsVy")
            return mOriginal.CheckBearingAtStart || mOriginal.CheckBearingAtEnd;
         // Any other property name gets the base class's answer.
         return base.Visible(propertyName, categoryName);
      }

      /// <summary>
      /// Takes the base category and renames the placeholder "Change This" to "Wood", the first
      /// entry in mCategoryOrder. Any other category passes through unchanged.
      /// </summary>
      public override string Category(string propertyName)
      {
         string cat = base.Category(propertyName);
         // Exact, case-sensitive text match against the base result.
         if (cat == "Change This")
            return "Wood";
         return cat;
      }

      /// <summary>
      /// Axial, Overrides and Material Overrides always start collapsed; every other category
      /// starts expanded only if the base agrees. Example: "Beam" returns
      /// base.CategoryStartsExpanded("Beam"), while "Overrides" returns false without asking the
      /// base.
      /// </summary>
      public override bool CategoryStartsExpanded(string categoryName)
      {
         return categoryName != "Axial"
             && categoryName != "Overrides"
             && categoryName != "Material Overrides"
             && base.CategoryStartsExpanded(categoryName);
      }

      /// <summary>
      /// Returns the shared static list; it cannot be altered, so callers all see the same fixed
      /// order.
      /// </summary>
      public override ImmutableList<string> GetOrderedCategories()
      {
         return mCategoryOrder;
      }

      /// <summary>
      /// Looks up the per-factor entry in the original CData. Every C-factor getter, option read
      /// and equality check goes through this lookup.
      /// </summary>
      private CFactorInfo GetCFactorInfo(CFactor factor)
      {
         return cData.Factors.Info(factor);
      }

      /// <summary>
      /// A factor with no stored value reads as 1, which is also the value OverrideCFactor stores
      /// when an override is switched on.
      /// </summary>
      private double GetCFactorValue(CFactor factor)
      {
         return GetCFactorInfo(factor).Value ?? 1;
      }

      /// <summary>
      /// Supplies the Ignore, Calculate or Override choice shown by the option properties and used
      /// by Visible for KM.
      /// </summary>
      private CFactorOption GetCFactorUseOption(CFactor factor)
      {
         return GetCFactorInfo(factor).UseOption;
      }

      /// <summary>
      /// Read from mOriginal on each use, like cData, so configuration With calls always start from
      /// the original configuration.
      /// </summary>
      private ConfigurationParameters mConfig { get { return mOriginal.Configuration; } }

      /// <summary>
      /// Drives both the Override flag properties and the visibility of every C-factor value field.
      /// </summary>
      private bool IsOverride(CFactor factor) { return cData.Factors.IsFactorOverriden(factor); }

      /// <summary>
      /// Compares against GetCFactorValue, so a missing value is compared as 1.
      /// </summary>
      private bool AreEqual(CFactor factor, double value) { return DoubleUtility.Equals(GetCFactorValue(factor), value); }

      /// <summary>
      /// Turning off stores CFactorInfo.Calculate; turning on always stores 1 as the starting
      /// value, whatever value the factor held before.
      /// </summary>
      private CData OverrideCFactor(CFactor factor, bool ovrRide)
      {
         if (!ovrRide)
            return SetCFactor(factor, CFactorInfo.Calculate);
         // Example: OverrideCL set to true stores Override(1) for CL, so the CL field reads 1 once
         // that CData is the original.
         return SetOverriddenCFactor(factor, 1);
      }

      /// <summary>
      /// Wraps the number in an Override CFactorInfo, used by every value property and by
      /// OverrideCFactor.
      /// </summary>
      private CData SetOverriddenCFactor(CFactor factor, double value)
      {
         return SetCFactor(factor, CFactorInfo.Override(value));
      }

      /// <summary>
      /// Builds a new CData from the original one, with the factor collection's entry for this
      /// factor replaced by info. The result is what setters assign to mTemplate.CData, so every
      /// other CData field keeps its original value.
      /// </summary>
      private CData SetCFactor(CFactor factor, CFactorInfo info)
      {
         return cData.WithFactors(cData.Factors.WithOverride(factor, info));
      }

      /// <summary>
      /// Maps an option chosen in an option property to the CFactorInfo that SetCFactor stores.
      /// </summary>
      private CData CFactorUsingOption(CFactor factor, CFactorOption option)
      {
         switch (option)
         {
            case CFactorOption.Ignore:
               // Ignore and Calculate store the shared CFactorInfo values of those names.
               return SetCFactor(factor, CFactorInfo.Ignore);
            case CFactorOption.Calculate:
               return SetCFactor(factor, CFactorInfo.Calculate);
            case CFactorOption.Override:
               // Override is routed through OverrideCFactor, so choosing it from the option list
               // resets the value to 1.
               return OverrideCFactor(factor, true);
            default:
               // Reached only for a CFactorOption value not handled by the three cases above, so
               // adding a member to that enum requires a case here.
               throw new IXRARIXException("was a new CFactorOption added?");
         }
      }
   }
}
