/*
 * Presents one project's Criteria record as a set of categorized, attributed properties for a
 * settings editor, along with read-only material and licence details. No setter changes the
 * wrapped record: each copies it with the copy constructor, changes one property on the copy and
 * passes the old and new records to CS.Controller.ModifyCriteria, so every edit goes through the
 * controller. Getters read either the wrapped record or the criteria of the controller's open
 * project, and several of them return fixed defaults when no project is open. The overrides at the
 * end supply text labels for enum values, hide properties that depend on other settings, collapse
 * two categories and give some rows symbol-bearing names.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Licensing;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Design.Members.Concrete;
using IXRARIX.Data;
using IXRARIX.Data.Load;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Analysis;

namespace IXRARIX.ConcreteSection.Management.ViewModels
{
  [DisplayName("Project Settings")]
  public class UIProjectSettings : UIObject
  {
    /// <summary>
    /// Constructor
    /// </summary>
    public UIProjectSettings(Criteria criteria)
    {
      // Every property that uses WrappedCriteria dereferences it, so a record is required here;
      // the label passed to the assertion names where the value came from.
      Debugging.AssertObject(criteria, "criteria sent to UIProjectSettings");
      WrappedCriteria = criteria;
    }

    #region Project

    [Category("Project")]
    [DisplayName("Coordinate System")]
    [Description("Choose the coordinate system to use for your data.")]
    public DefaultCoordinateSystem System
    {
      get { return WrappedCriteria.CoordinateSystem; }
      set
      {
        // Compares with the current getter value, so choosing the same coordinate system builds no
        // new record and makes no ModifyCriteria call.
        if (this.System != value)
        {
          // The object initializer runs after the copy constructor, so the copy keeps every other
          // setting of the wrapped record and only CoordinateSystem differs.
          var newRec = new Criteria(WrappedCriteria) { CoordinateSystem = value };
          CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
        }
      }
    }

    [DisplayName("Risk Category")]
    [Description("Specify the structure's Risk category as defined in Table 1604.5 of the IBC.")]
    [Category("Project")]
    public RiskCategory Risk
    {
      get { return WrappedCriteria.RiskCategory; }
      set
      {
        // Same change guard as System: only a different risk category reaches the controller.
        if (WrappedCriteria.RiskCategory != value)
        {
          Criteria newRec = new Criteria(this.WrappedCriteria) { RiskCategory = value };
          CS.Controller.ModifyCriteria(this.WrappedCriteria, newRec);
        }
      }
    }

    [Category("Project")]
    [DisplayName("Enforce Cover")]
    [BooleanText("Yes", "No")]
    [Description("Should all reinforcement be inside the concrete boundary with a\r\nspecified cover distance?")]
    public bool EnforceCover
    {
      get { return WrappedCriteria.EnforceCover; }
      set
      {
        if (WrappedCriteria.EnforceCover != value)
        {
          // Turning EnforceCover off does not clear Cover. Visible only hides the Cover row, so
          // the stored cover remains and shows again when cover is enforced.
          Criteria newRec = new Criteria(this.WrappedCriteria) { EnforceCover = value };
          CS.Controller.ModifyCriteria(this.WrappedCriteria, newRec);
        }
      }
    }

    [Category("Project")]
    [DisplayName("Cover")]
    [Description("The cover to use for all reinforcing.")]
    [Units(Core.Units.ETUnit.LENGTH_SMALL_UNIT, Core.Units.ETUnitRange.NOT_NEGATIVE_VALUE)]
    public double Cover
    {
      get { return WrappedCriteria.Cover; }
      set
      {
        // Cover has no equality check, unlike the guarded setters above. Setting the same value
        // still builds a new record and calls ModifyCriteria, and the same holds for every setter
        // from here through Gamma.
        Criteria newRec = new Criteria(this.WrappedCriteria) { Cover = value };
        CS.Controller.ModifyCriteria(this.WrappedCriteria, newRec);
      }
    }

    [DisplayName("Material")]
    [Category("Analysis")]
    [Description("The concrete material used for the model.")]
    [DialogControl]
    public string Material => CS.Controller.Project.Model.Concrete.ShortName;

    [Category("Analysis")]
    [Description("The Design Code used to determine the Strength Reduction Factors (Phi) for the Axial and Flexure capacity.\r\nIf set to 'None', a Phi factor of 1.0 is used.")]
    public StrengthReduction StrengthReduction
    {
      // Reads the open project's criteria rather than WrappedCriteria, while the setter bases its
      // copy on WrappedCriteria; the two agree when the wrapped record is the project's current
      // one.
      get { return CS.Controller.Project.Criteria.StrengthReduction; }
      set
      {
        var newRec = new Criteria(WrappedCriteria) { StrengthReduction = value };
        CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
      }
    }

    [Category("Analysis")]
    [DisplayName("Transverse Reinforcement")]
    [Description("The type of transverse reinforcement used in the section. Only used to determine Phi.")]
    public ConfinementReinfType TransverseReinforcement
    {
      // Shown only while StrengthReduction is not None (see Visible), since this value only
      // affects Phi.
      get { return CS.Controller.Project.Criteria.TransverseReinforcement; }
      set
      {
        var newRec = new Criteria(WrappedCriteria) { TransverseReinforcement = value };
        CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
      }
    }

    [Category("Performance vs. Accuracy")]
    [DisplayName("Interaction Points")]
    [IntValueRange(2000, 3)]
    [Description("The number of points to use in each interaction diagram.")]
    public int SlicePoints
    {
      get
      {
        // With no project open, the getter reports 0 and does not touch Project, which is read
        // only after IsProjectOpen is true. SliceCount, Epso, MaximumStressFactor, Epsu and Gamma
        // follow the same pattern.
        int returnVar = 0;
        if (CS.Controller.IsProjectOpen)
        {
          returnVar= CS.Controller.Project.Criteria.SlicePoints;
        }
        return returnVar;
      }

      set
      {
        Criteria newRec = new Criteria(this.WrappedCriteria) { SlicePoints = value };
        CS.Controller.ModifyCriteria( this.WrappedCriteria, newRec );
      }
    }

    [Category("Performance vs. Accuracy")]
    [DisplayName("Quadrant Slices")]
    [Description("The number of interaction diagram slices used in each quadrant to create the interaction surface.")]
    [IntValueRange(2000, 1)]
    public int SliceCount
    {
      get
      {
        int returnVar = 0;
        if (CS.Controller.IsProjectOpen)
        {
          returnVar = CS.Controller.Project.Criteria.SliceCount;
        }
        return returnVar;
      }
      set
      {
        Criteria newRec = new Criteria(WrappedCriteria) { SliceCount = value };
        CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
      }
    }

    [Category("Performance vs. Accuracy")]
    [DisplayName("Mesh Refinement")]
    [Description("Describes how finely the model should be meshed for analysis. Larger values lead to more meshed plates.\r\nMore plate elements make the results more accurate, but take longer to analyze.")]
    [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
    public double MeshRefinement
    {
      get
      {
        // With no project open this returns 1 rather than 0, as do the three tolerance getters
        // below.
        if (!CS.Controller.IsProjectOpen)
        {
          return 1;
        }
        return CS.Controller.Project.Criteria.MeshRefinement;
      }
      set
      {
        Criteria newRec = new Criteria(WrappedCriteria) { MeshRefinement = value };
        CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
      }
    }

    /// <summary>
    /// The three tolerances combine as the descriptions state. For example, with a relative
    /// tolerance of 0.001 and an absolute force tolerance of 1, an applied axial load of 500 allows
    /// an error of Max(0.5, 1) = 1, while 5000 allows Max(5, 1) = 5.
    /// </summary>
    [Category("Advanced Solver Settings")]
    [DisplayName("Relative Tolerance")]
    [Description("Acceptable relative error between applied and computed forces/moments, used in convergence checks. \r\nThe solver checks: error ≤ Max(relative × applied, absolute).\r\nOnly used for Stress Results.")]
    [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
    public double RelativeTolerance
    {
      get
      {
        if (!CS.Controller.IsProjectOpen)
        {
          return 1;
        }
        return CS.Controller.Project.Criteria.RelativeTolerance;
      }
      set
      {
        Criteria newRec = new Criteria(WrappedCriteria) { RelativeTolerance = value };
        CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
      }
    }

    /// <summary>
    /// Applies to axial force only; moment errors use AbsoluteMomentTolerance below under the same
    /// Max rule.
    /// </summary>
    [Category("Advanced Solver Settings")]
    [DisplayName("Absolute Force Tolerance")]
    [Description("Minimum absolute tolerance for axial force error, used when the applied axial load is small or zero. \r\nThe solver checks: error ≤ Max(relative × applied, absolute).\r\nOnly used for Stress Results.")]
    [Units(ETUnit.FORCE_UNIT, ETUnitRange.POSITIVE_VALUE)]
    public double AbsoluteForceTolerance
    {
      get
      {
        if (!CS.Controller.IsProjectOpen)
        {
          return 1;
        }
        return CS.Controller.Project.Criteria.AbsoluteForceTolerance;
      }
      set
      {
        Criteria newRec = new Criteria(WrappedCriteria) { AbsoluteForceTolerance = value };
        CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
      }
    }

    [Category("Advanced Solver Settings")]
    [DisplayName("Absolute Moment Tolerance")]
    [Description("Minimum absolute tolerance for moment error (Mx and My), used when the applied moment is small or zero. \r\nThe solver checks: error ≤ Max(relative × applied, absolute).\r\nOnly used for Stress Results.")]
    [Units(ETUnit.MOMENT_UNIT, ETUnitRange.POSITIVE_VALUE)]
    public double AbsoluteMomentTolerance
    {
      get
      {
        if (!CS.Controller.IsProjectOpen)
        {
          return 1;
        }
        return CS.Controller.Project.Criteria.AbsoluteMomentTolerance;
      }
      set
      {
        Criteria newRec = new Criteria(WrappedCriteria) { AbsoluteMomentTolerance = value };
        CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
      }
    }

    #endregion

    #region StressStrainCurve

    /// <summary>
    /// The Units attribute limits this strain to the range 0.0000001 to 0.1, and DisplayName
    /// replaces the row label with "εo".
    /// </summary>
    [Category("Stress-Strain Curve")]
    [DisplayName("Epso")]
    [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.SPECIFIED_RANGE, .0000001, .1)]
    [Description("The concrete strain at the maximum compressive stress.")]
    public double Epso
    {
      get
      {
        double returnvar = 0;
        if (CS.Controller.IsProjectOpen)
        {
          returnvar= CS.Controller.Project.Criteria.Epso;
        }
        return returnvar;
      }
      set
      {
        Criteria newRec = new Criteria(WrappedCriteria) { Epso = value };
        CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
      }
    }

    /// <summary>
    /// Works as the description says: with k = 0.85 and f'c = 4000, the maximum stress f"c is 0.85
    /// × 4000 = 3400. The attribute keeps k between 0.1 and 10.
    /// </summary>
    [Category("Stress-Strain Curve")]
    [DisplayName("Maximum Stress Factor, k")]
    [Description("Multiplier 'k' for the compressive strength, f’c, to obtain the  \r\nmaximum compressive stress, f”c.")]
    [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.SPECIFIED_RANGE, .1, 10)]
    public double MaximumStressFactor
    {
      get
      {
        double returnvar = 0;
        if (CS.Controller.IsProjectOpen)
        {
          returnvar = CS.Controller.Project.Criteria.MaximumStressFactor;
        }
        return returnvar;
      }
      set
      {
        Criteria newRec = new Criteria(WrappedCriteria) { MaximumStressFactor = value };
        CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
      }
    }

    [Category("Stress-Strain Curve")]
    [DisplayName("Failure Strain")]
    [Description("The strain in the section's extreme fiber when the section is considered at full capacity.")]
    public FailureStrain FailureStrain
    {
      get
      {
        // With no project open this reports Epso, which also hides the Epsu and Gamma rows, since
        // Visible shows them only when FailureStrain is Epsu.
        if (!CS.Controller.IsProjectOpen)
        {
          return FailureStrain.Epso;
        }
        return CS.Controller.Project.Criteria.FailureStrain;
      }
      set
      {
        // Choosing Epsu makes the Epsu and Gamma rows appear, and choosing Epso hides them again
        // without clearing their stored values.
        Criteria newRec = new Criteria(WrappedCriteria) { FailureStrain = value };
        CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
      }
    }

    [Category("Stress-Strain Curve")]
    [DisplayName("Epsu")]
    [Description("The ultimate concrete strain.")]
    [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.SPECIFIED_RANGE, .0000001, .1)]
    public double Epsu
    {
      get
      {
        double returnvar = 0;
        if (CS.Controller.IsProjectOpen)
        {
          returnvar = CS.Controller.Project.Criteria.Epsu;
        }
        return returnvar;
      }
      set
      {
        Criteria newRec = new Criteria(WrappedCriteria) { Epsu = value };
        CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
      }
    }

    /// <summary>
    /// Gamma is limited to the range 0 to 1 by its Units attribute, and DisplayName appends ", γ"
    /// to its label.
    /// </summary>
    [Category("Stress-Strain Curve")]
    [DisplayName("Confinement Factor")]
    [Description("The 'gamma' confinement factor used to calculate the compressive stress at the ultimate concrete strain.")]
    [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.SPECIFIED_RANGE, 0, 1)]
    public double Gamma
    {
      get
      {
        double returnvar = 0;
        if (CS.Controller.IsProjectOpen)
        {
          returnvar = CS.Controller.Project.Criteria.Gamma;
        }
        return returnvar;
      }
      set
      {
        var newRec = new Criteria(WrappedCriteria) { Gamma = value };
        CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
      }
    }

    /// <summary>
    /// Returns the fixed text "Definitions..." and holds no criteria value; with no setter it
    /// cannot be edited as a value.
    /// </summary>
    [Category("Stress-Strain Curve")]
    [DisplayName("Stress-Strain")]
    [DialogControl]
    public string StressStrainDefinitions => "Definitions...";

    #endregion

    #region Seismic

    [Category("IBC Seismic Loading")]
    [DisplayName("SDS")]
    [Description("The design spectral response acceleration at short periods as defined by the ASCE 7-10.")]
    [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
    public double SDS
    {
      get { return this.WrappedCriteria.SDS; }
      set
      {
        // Doubles are compared through DoubleUtility.Equals rather than ==, and when it reports
        // them equal no new record is created.
        if (!DoubleUtility.Equals(this.SDS, value))
        {
          var newRec = new Criteria(WrappedCriteria) { SDS = value };
          CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
        }
      }
    }

    [Category("IBC Seismic Loading")]
    [DisplayName("Category")]
    [Description("The Seismic Performance Categories as defined by the ASCE 7-10.")]
    public SeismicDesignCategory ECategory
    {
      get { return WrappedCriteria.SeismicDesignCategory; }
      set
      {
        // Changing the category also changes which rows show, because Visible displays Type5Irreg
        // only for category C.
        if (WrappedCriteria.SeismicDesignCategory != value)
        {
          Criteria newRec = new Criteria(this.WrappedCriteria) { SeismicDesignCategory = value };
          CS.Controller.ModifyCriteria(this.WrappedCriteria, newRec);
        }
      }
    }

    [Category("IBC Seismic Loading")]
    [DisplayName("Type 5 Irreg.")]
    [BooleanText("Yes", "No")]
    [Description("Horizontal structural irregularity as defined in Table 12.3-1.  ASCE-7 \r\northogonal procedure section 12.5.3 will be required for type 5 irregularities.  \r\nMany more autogenerated load cases will be created for the type 5 irregularity.")]
    public bool Type5Irreg
    {
      get { return WrappedCriteria.Type5Irregularity; }
      set
      {
        // The stored flag is kept even while the row is hidden for other categories, so it still
        // sits in the record passed to the controller.
        if (WrappedCriteria.Type5Irregularity != value)
        {
          Criteria newRec = new Criteria(this.WrappedCriteria) { Type5Irregularity = value };
          CS.Controller.ModifyCriteria(this.WrappedCriteria, newRec);
        }
      }
    }

    [Category("IBC Seismic Loading")]
    [DisplayName("Overstrenth X")]
    [Description("Parameter for systems and members requiring overstrength factors as defined by IBC/ASCE7.")]
    [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
    public double OverstrengthX
    {
      get { return WrappedCriteria.OmegaX; }
      set
      {
        // Each overstrength and redundancy setter guards against its own getter, which reads the
        // OmegaX..OmegaZ or RhoX..RhoZ field for the same axis, so only a changed value is sent
        // on.
        if (!DoubleUtility.Equals(OverstrengthX, value))
        {
          Criteria newRec = new Criteria(this.WrappedCriteria) { OmegaX = value };
          CS.Controller.ModifyCriteria(this.WrappedCriteria, newRec);
        }
      }
    }

    [Category("IBC Seismic Loading")]
    [DisplayName("Overstrenth Y")]
    [Description("Parameter for systems and members requiring overstrength factors as defined by IBC/ASCE7.")]
    [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
    public double OverstrengthY
    {
      get { return WrappedCriteria.OmegaY; }
      set
      {
        if (!DoubleUtility.Equals(OverstrengthY, value))
        {
          Criteria newRec = new Criteria(this.WrappedCriteria) { OmegaY = value };
          CS.Controller.ModifyCriteria(this.WrappedCriteria, newRec);
        }
      }
    }

    [Category("IBC Seismic Loading")]
    [DisplayName("Overstrenth Z")]
    [Description("Parameter for systems and members requiring overstrength factors as defined by IBC/ASCE7.")]
    [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
    public double OverstrengthZ
    {
      get { return WrappedCriteria.OmegaZ; }
      set
      {
        if (!DoubleUtility.Equals(OverstrengthZ, value))
        {
          Criteria newRec = new Criteria(this.WrappedCriteria) { OmegaZ = value };
          CS.Controller.ModifyCriteria(this.WrappedCriteria, newRec);
        }
      }
    }

    [Category("IBC Seismic Loading")]
    [DisplayName("X Redundancy")]
    [Description("Factor for structures exhibiting redundant features as defined by IBC/ASCE7.")]
    [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
    public double RedundancyX
    {
      get { return WrappedCriteria.RhoX; }
      set
      {
        if (!DoubleUtility.Equals(RedundancyX, value))
        {
          Criteria newRec = new Criteria(this.WrappedCriteria) { RhoX = value };
          CS.Controller.ModifyCriteria(this.WrappedCriteria, newRec);
        }
      }
    }

    [Category("IBC Seismic Loading")]
    [DisplayName("Y Redundancy")]
    [Description("Factor for structures exhibiting redundant features as defined by IBC/ASCE7.")]
    [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
    public double RedundancyY
    {
      get { return WrappedCriteria.RhoY; }
      set
      {
        if (!DoubleUtility.Equals(RedundancyY, value))
        {
          Criteria newRec = new Criteria(WrappedCriteria) { RhoY = value };
          CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
        }
      }
    }

    [Category("IBC Seismic Loading")]
    [DisplayName("Z Redundancy")]
    [Description("Factor for structures exhibiting redundant features as defined by IBC/ASCE7.")]
    [Units(ETUnit.UNITLESS_UNIT, ETUnitRange.POSITIVE_VALUE)]
    public double RedundancyZ
    {
      get { return WrappedCriteria.RhoZ; }
      set
      {
        if (!DoubleUtility.Equals(RedundancyZ, value))
        {
          Criteria newRec = new Criteria(this.WrappedCriteria) { RhoZ = value };
          CS.Controller.ModifyCriteria(this.WrappedCriteria, newRec);
        }
      }
    }

    #endregion

    #region Miscellaneous

    [Category("Miscellaneous")]
    [DisplayName("Title")]
    [Description("Optional descriptive title for your project, if blank the file name is used.")]
    public string Title
    {
      get { return WrappedCriteria.ProjectTitle; }
      set
      {
        // In C#, string != compares values, so retyping an identical title makes no call, while a
        // change in case alone counts as a change.
        if (value != Title)
        {
          Criteria newRec = new Criteria(WrappedCriteria) { ProjectTitle = value };
          CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
        }
      }
    }

    [Category("Miscellaneous")]
    [DisplayName("Billing Reference")]
    [Description("Optional billing or other reference information to report to help you stay organized.")]
    public string BillingReference
    {
      get { return WrappedCriteria.BillingInformation; }
      set
      {
        // Same guard as Title, applied to the BillingInformation field of the record.
        if (value != BillingReference)
        {
          Criteria newRec = new Criteria(this.WrappedCriteria) { BillingInformation = value };
          CS.Controller.ModifyCriteria(this.WrappedCriteria, newRec);
        }
      }
    }

    [Category("Miscellaneous")]
    [DisplayName("Project Notes")]
    [DialogControl]
    [Description("Lets you add text that is stored with your project file and reported with 'Project Settings'.")]
    public string ProjectNotes
    {
      get 
      {
        // Empty notes show the prompt "Add a note" instead of a blank cell.
        if (WrappedCriteria.ProjectNotes.Length == 0)
        {
          return "Add a note";
        }
        // Splitting on both '\n' and '\r' leaves an empty piece between the two characters of a
        // CRLF break; only whether there is more than one piece matters. For example, "Beam
        // A\r\nCheck bars" splits into "Beam A", "" and "Check bars", so the cell shows "Beam
        // A...".
        string[] note = WrappedCriteria.ProjectNotes.Split(new char[] { '\n', '\r' });
        if (note.Length == 1)
        {
          // With no line break, the whole note is shown unchanged.
          return WrappedCriteria.ProjectNotes;
        }
        else
        {
          return note[0] + "...";
        }
      }
      set
      {
        // The comparison is made with the getter's summary, not the stored text, so a value equal
        // to the summary shown (such as "Add a note" when the notes are empty) is not written.
        if (value != ProjectNotes)
        {
          Criteria newRec = new Criteria(WrappedCriteria) { ProjectNotes = value };
          CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
        }
      }
    }

    /// <summary>
    /// The allowed range comes from Criteria.LOW_NODE_TOLERANCE and Criteria.HIGH_NODE_TOLERANCE
    /// through the Units attribute, and setting an equal value makes no call.
    /// </summary>
    [Category("Miscellaneous")]
    [DisplayName("Location Tolerance")]
    [Description("A setting specifying how close verticies may be placed before ConcreteSection combines them.")]
    [Units(ETUnit.LENGTH_SMALL_UNIT, ETUnitRange.SPECIFIED_RANGE, Criteria.LOW_NODE_TOLERANCE, Criteria.HIGH_NODE_TOLERANCE)]
    public double NodalTolerance
    {
      get { return WrappedCriteria.NodalTolerance; }
      set
      {
        if (!DoubleUtility.Equals(NodalTolerance, value))
        {
          Criteria newRec = new Criteria(WrappedCriteria) { NodalTolerance = value };
          CS.Controller.ModifyCriteria(WrappedCriteria, newRec);
        }
      }
    }

    [Category("License")]
    [DisplayName("Licensed To")]
    public string LicensedTo
    {
      // Licence rows read the static LicenseeInformation, not the criteria, and have no setters.
      get { return LicenseeInformation.Engineer; }
    }


    [Category("License")]
    [DisplayName("Company")]
    public string Company
    {
      get { return LicenseeInformation.Company; }
    }

    [Category("License")]
    [DisplayName("License Type")]
    public string LicenseType
    {
      // LicenseText turns the current License value into display text.
      get { return LicenseeInformation.LicenseText(LicenseeInformation.License); }
    }

    #endregion

    // ENUM CONVERTER

    private static readonly Dictionary<string, Enum> mProjectRiskCategoryMap = new Dictionary<string, Enum>
    {
      { "I",    RiskCategory.I   },
      { "II",   RiskCategory.II  },
      { "III",  RiskCategory.III },
      { "IV",   RiskCategory.IV  },
    };

    /// <summary>
    /// Each map pairs a text label with the enum value it stands for, and EnumConverter selects one
    /// by property name. Dictionary keys are unique, so each label maps to exactly one value.
    /// </summary>
    private static readonly Dictionary<string, Enum> mIBCSeismicCategoryMap = new Dictionary<string, Enum>
    {
      { "A", SeismicDesignCategory.A },
      { "B", SeismicDesignCategory.B },
      { "C", SeismicDesignCategory.C },
      { "D", SeismicDesignCategory.D },
      { "E", SeismicDesignCategory.E },
      { "F", SeismicDesignCategory.F },
    };

    /// <summary>
    /// The labels differ from the enum member names here, for example "Polar X" for PolarX.
    /// </summary>
    private static readonly Dictionary<string, Enum> mCoordinateActionMap = new Dictionary<string, Enum>
    {
      { "Cartesian",  DefaultCoordinateSystem.Cartesian  },
      { "Polar X",    DefaultCoordinateSystem.PolarX     },
      { "Polar Y",    DefaultCoordinateSystem.PolarY     },
      { "Polar Z",    DefaultCoordinateSystem.PolarZ     },
      { "Spherical",  DefaultCoordinateSystem.Spherical  }
    };

    /// <summary>
    /// Held in a Lazy, whose Value is first read in EnumConverter. Labels come from
    /// SpecHelpers.Name for each entry of SpecHelpers.StrengthReductions.
    /// </summary>
    private static readonly Lazy<IReadOnlyDictionary<string, Enum>> mStrengthReductionMap =
      MakeLazyMap(SpecHelpers.StrengthReductions, s => SpecHelpers.Name(s));

    /// <summary>
    /// Same lazy form, with labels taken from ConcreteEnums.Description for each entry of
    /// ConcreteEnums.TransverseReinfs.
    /// </summary>
    private static readonly Lazy<IReadOnlyDictionary<string, Enum>> mTransverseReinfMap =
      MakeLazyMap(ConcreteEnums.TransverseReinfs, r => ConcreteEnums.Description(r));

    /// <summary>
    /// Uses the same symbols, εo and εu, that DisplayName gives the Epso and Epsu rows, so the
    /// choice and the rows it reveals read alike.
    /// </summary>
    private static readonly Dictionary<string, Enum> mStrainMap = new Dictionary<string, Enum>
    {
      { "εo", FailureStrain.Epso },
      { "εu", FailureStrain.Epsu },
    };

    /// <summary>
    /// Public and readonly: it is assigned once in the constructor and never replaced, so after
    /// ModifyCriteria this instance still refers to the record it was built with.
    /// </summary>
    public readonly Criteria WrappedCriteria = null;

    public override IReadOnlyDictionary<string, Enum> EnumConverter(string propertyName)
    {
      // Names are compared through nameof, so renaming a property keeps these branches matched to
      // it; any name not listed falls back to the base mapping.
      if (propertyName == nameof(Risk))
      {
        return mProjectRiskCategoryMap;
      }
      else if (propertyName == nameof(ECategory))
      {
        return mIBCSeismicCategoryMap;
      }
      else if (propertyName == nameof(System))
      {
        return mCoordinateActionMap;
      }
      else if (propertyName == nameof(StrengthReduction))
      {
        return mStrengthReductionMap.Value;
      }
      else if (propertyName == nameof(TransverseReinforcement))
      {
        return mTransverseReinfMap.Value;
      }
      else if (propertyName == nameof(FailureStrain))
      {
        return mStrainMap;
      }
      return base.EnumConverter(propertyName);
    }

    public override bool Visible(string propertyName, string categoryName)
    {
      if (propertyName == nameof(Type5Irreg))
      {
        // Type5Irreg is shown only for seismic design category C. The other rows listed depend on
        // EnforceCover, StrengthReduction or FailureStrain, and any other property defers to the
        // base.
        return this.ECategory == SeismicDesignCategory.C;
      }
      else if (propertyName == nameof(Cover))
      {
        return EnforceCover;
      }
      else if (propertyName == nameof(TransverseReinforcement))
      {
        return StrengthReduction != StrengthReduction.None;
      }
      else if (propertyName == nameof(Epsu))
      {
        return FailureStrain == FailureStrain.Epsu;
      }
      else if (propertyName == nameof(Gamma))
      {
        return FailureStrain == FailureStrain.Epsu;
      }
      return base.Visible(propertyName, categoryName);
    }

    public override bool CategoryStartsExpanded(string categoryName)
    {
      // Both of these categories start collapsed, and every other category uses the base default.
      if (categoryName == "IBC Seismic Loading")
      {
        return false;
      }
      else if (categoryName == "Advanced Solver Settings")
      {
        return false;
      }
      return base.CategoryStartsExpanded(categoryName);
    }

    public override string DisplayName(string propertyName)
    {
      if (propertyName == nameof(StrengthReduction))
      {
        // These three return fixed labels in place of the DisplayName attribute text, for example
        // "εo" instead of "Epso".
        return "Strength Reduction, ϕ";
      }
      else if (propertyName == nameof(Epso))
      {
        return "εo";
      }
      else if (propertyName == nameof(Epsu))
      {
        return "εu";
      }

      // Gamma keeps whatever name the base returns and adds the suffix ", γ", while every other
      // property gets the base name unchanged.
      string name= base.DisplayName(propertyName);

      if (propertyName == nameof(Gamma))
      {
        return name + ", γ";        
      }
      return name;
    }
  }
}
