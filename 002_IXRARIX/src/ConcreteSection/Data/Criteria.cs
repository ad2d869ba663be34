using System;
using System.IO;
using System.Linq;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Units;
using IXRARIX.Data;
using IXRARIX.Data.Load;
using IXRARIX.Design.Members.Concrete;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Data.Analysis;

namespace IXRARIX.ConcreteSection.Data
{
    /// <summary>
    /// Design settings for one cross-section project. Write and Read use a versioned binary layout,
    /// and every public setter calls CheckID before it changes a value.
    /// </summary>
    public class Criteria : BaseData, ICodeCombinationCriteria, IModelCriteria
    {
        public const double LOW_NODE_TOLERANCE = 0.001;
        public const double HIGH_NODE_TOLERANCE = 36;

        /// <summary>
        /// The redundancy factors associated with each direction. 
        /// </summary>
        double[] mRho;

        /// <summary>
        /// The over strength factors associated with each direction.
        /// </summary>
        double[] mOmega;

        /// <summary>
        /// The design spectrum response acceleration parameter at short periods.
        /// </summary>
        double mSDS;

        /// <summary>
        /// Indicates whether the design has a Type 5 structural irregularity.
        /// </summary>
        bool mType5Irregularity;

        /// <summary>
        /// The SeismicDesignCategory assigned to this project.
        /// </summary>
        SeismicDesignCategory mSeismicDesignCategory;

        /// <summary>
        /// The risk category (CBC) assigned to this project.
        /// </summary>
        RiskCategory mRiskCategory;

        /// <summary>
        /// The name of the project. 
        /// </summary>
        string mProjectTitle;

        /// <summary>
        /// Billing code information. 
        /// </summary>
        string mBilling;

        /// <summary>
        /// General notes about the project. 
        /// </summary>
        string mProjectNotes;

        /// <summary>
        /// The node connection tolerance. (Proximate members
        /// auto-connect if they are this close to one another).
        /// </summary>
        double mNodalTolerance ;

        /// <summary>
        /// Whether or not offsets should be ignored in the design.
        /// </summary>
        bool mIgnoreOffsets;

        /// <summary>
        /// The default coordinate system for the project, either Cartesian or Cylindrical.
        /// </summary>
        DefaultCoordinateSystem mCoordinateSystem;

        /// <summary>
        /// The strain at maximum compressive stress, used in stress-strain curves.
        /// </summary>
        double mEpso;

        /// <summary>
        /// The ultimate compressive strain, used in stress-strain curves.
        /// </summary>
        double mEpsu;

        /// <summary>
        /// The maximum stress defined by concrete normal weight or lightweight
        /// concrete used in stress-strain curves.
        /// </summary>
        double mMaximumStressFactor;

        /// <summary>
        /// Defines whether failure is at Epsu or 0.75*Epsu.
        /// </summary>
        FailureStrain mFailureStrain;

        /// <summary>
        /// The number of interaction points to be calculated.
        /// </summary>
        int mSlicePoints;

        /// <summary>
        /// The number of slices to divide area enclosed by stress strain curve.
        /// </summary>
        int mSliceCount;

        /// <summary>
        /// The option to reduce concrete strength in P-M analysis. None, ACI
        /// and ACI spiral options are available. 
        /// </summary>
        StrengthReduction mStrengthReduction;

        /// <summary>
        /// The option to select tied or spiraled transverse reinforcement. Used
        /// to determine strength reduction factor, phi.
        /// </summary>
        ConfinementReinfType mTransverseReinf;

        /// <summary>
        /// The option to enforce cover on section
        /// </summary>
        bool mEnforceCover;

        /// <summary>
        /// Section cover
        /// </summary>
        double mCover;

        /// <summary>
        /// Mesh refinement control
        /// </summary>
        double mMeshRefinement;

        /// <summary>
        /// Relative solver tolerance
        /// </summary>
        double mRelativeTolerance;

        /// <summary>
        /// Absolute tolerance for force equilibrium
        /// </summary>
        double mAbsForceTol;

        /// <summary>
        /// Absolute tolerance for moment equilibrium
        /// </summary>
        double mAbsMomentTol;

        /// <summary>
        /// Gamma factor used to calculate concrete stress strain curves
        /// </summary>
        double mGamma;

        #region IO
        public override void Write( BinaryWriter stream )
        {
            // The version stamp goes before the base data, and the same stamp is written again at
            // the end. Read checks the leading stamp first and passes the version it found to
            // DoubleCheckVersion once all fields are read. Any change to the field order or widths
            // below needs a new stamp and a matching branch in Read.
            stream.Write(20250620);
            base.Write( stream );

            // Rho and Omega are interleaved per direction (RhoX, OmegaX, RhoY, OmegaY, RhoZ,
            // OmegaZ), and Read uses the same loop. Both arrays must have at least 3 entries.
            for (int i = 0; i < 3; i++)
            {
                stream.Write(mRho[i]);
                stream.Write(mOmega[i]);
            }

            stream.Write(mSDS);
            stream.Write(mType5Irregularity);
            // Enums are written at fixed widths: Int16 here and for the coordinate system and
            // failure strain, and Int32 for the strength reduction and transverse reinforcement.
            // Read must use the same width for each field.
            stream.Write((short)mSeismicDesignCategory);
            stream.Write((short)mRiskCategory);
                            
            stream.Write(mProjectTitle);
            stream.Write(mBilling);
            stream.Write(mProjectNotes);
            stream.Write(mNodalTolerance);
            stream.Write(mIgnoreOffsets);
            stream.Write((short)mCoordinateSystem);
            stream.Write(mEpso);
            stream.Write(mEpsu);
            stream.Write(mMaximumStressFactor);
            stream.Write((short)mFailureStrain);
            stream.Write(mSlicePoints);
            stream.Write(mSliceCount);
            stream.Write(mGamma);
            // These two Int32 values are the layout that ReadStrengthReductionInfo expects from
            // version 20181003 onward.
            stream.Write( (int)mStrengthReduction );
            stream.Write( (int)mTransverseReinf );
            stream.Write(mEnforceCover);
            stream.Write(mCover);
            stream.Write(mMeshRefinement);
            stream.Write(mRelativeTolerance);
            stream.Write(mAbsForceTol);
            stream.Write(mAbsMomentTol);

            stream.Write(20250620);
        }

        public override void Read( BinaryReader stream, IReadReference project)
        {
            // Every version test below compares against the version stored in the file, not the
            // current stamp, so older files skip or default the fields they lack.
            int fileVersion = ReadFile.CheckVersion(stream, "Criteria", 20250620);

            // The base data sits between the leading stamp and the Rho and Omega values, which
            // matches the order in Write.
            base.Read( stream, project);

            for (int i = 0; i < 3; i++)
            {
                mRho[i] = stream.ReadDouble();
                mOmega[i] = stream.ReadDouble();
            }

            mSDS = stream.ReadDouble();
            mType5Irregularity = stream.ReadBoolean();
            mSeismicDesignCategory = (SeismicDesignCategory)stream.ReadInt16();
            mRiskCategory = (RiskCategory)stream.ReadInt16();

            mProjectTitle = stream.ReadString(); 
            mBilling = stream.ReadString();
            mProjectNotes = stream.ReadString();
            mNodalTolerance = stream.ReadDouble();
            mIgnoreOffsets = stream.ReadBoolean();

            // Files older than 20171218 carry an extra Int32 after the offsets flag. It is read
            // and discarded so that the coordinate system lines up.
            if (fileVersion < 20171218)
            {
                stream.ReadInt32();
            }

            mCoordinateSystem = DefaultCoordinateSystem.Cartesian;
            mCoordinateSystem = (DefaultCoordinateSystem)stream.ReadInt16();

            mEpso = stream.ReadDouble();
            mEpsu = stream.ReadDouble();
            mMaximumStressFactor = stream.ReadDouble();
            // Files before 20250526 hold no failure strain and get Epso_Epsu. A newly constructed
            // Criteria defaults to Epsu instead.
            mFailureStrain = (fileVersion >= 20250526 ? (FailureStrain)stream.ReadInt16() : FailureStrain.Epso_Epsu);
            mSlicePoints = stream.ReadInt32();
            mSliceCount = stream.ReadInt32();
            mGamma = stream.ReadDouble();

            // Files from 20170905 up to, but not including, 20171218 carry an extra double after
            // Gamma. It is read and discarded.
            if (fileVersion >= 20170905 && fileVersion < 20171218)
            {
                stream.ReadDouble();
            }

            // This must run after Gamma and before the cover fields, because the number of bytes
            // it consumes depends on the file version.
            ReadStrengthReductionInfo(stream, fileVersion);

            // Files before 20180731 leave the cover flag and cover at whatever this instance
            // already held; a freshly constructed instance has false and 1.5.
            if (fileVersion >= 20180731)
            {
                mEnforceCover = stream.ReadBoolean();
                mCover = stream.ReadDouble();
            }

            // Files before 20250521 keep the current mesh refinement, which is 500 on a fresh
            // instance.
            if (fileVersion >= 20250521)
            {
                mMeshRefinement = stream.ReadDouble();
            }

            // Files before 20250620 keep the current solver tolerances; a fresh instance has 0.03,
            // 1.0 and 12.0.
            if (fileVersion >= 20250620)
            {
                mRelativeTolerance = stream.ReadDouble();
                mAbsForceTol = stream.ReadDouble();
                mAbsMomentTol = stream.ReadDouble();
            }

            // This runs after all version-dependent fields are read, so the stream is positioned
            // at the trailing stamp that Write emitted.
            ReadFile.DoubleCheckVersion(stream, fileVersion);
        }

        /// <summary>
        /// Before 20171218 nothing is read. From 20171218 up to, but not including, 20181003 one
        /// Int16 encodes both settings. From 20181003 onward two Int32 enum values follow.
        /// </summary>
        private void ReadStrengthReductionInfo( BinaryReader stream, int fileVersion )
        {
            // c20171218 - introduce StrengthReduction
            if (fileVersion < 20181003)
            {
                // Read the legacy stream setting
                if (fileVersion < 20171218)
                {
                    mStrengthReduction = StrengthReduction.None;
                    mTransverseReinf = ConfinementReinfType.Other;
                }
                else
                {
                    // The legacy code maps as follows: 0 gives no reduction with Other, 1 gives
                    // ACI with Spiral, and 2 gives ACI with Other.
                    switch (stream.ReadInt16())
                    {
                        case 0:
                            mStrengthReduction = StrengthReduction.None;
                            mTransverseReinf = ConfinementReinfType.Other;
                            break;
                        case 1:
                            mStrengthReduction = StrengthReduction.ACI;
                            mTransverseReinf = ConfinementReinfType.Spiral;
                            break;
                        case 2:
                            mStrengthReduction = StrengthReduction.ACI;
                            mTransverseReinf = ConfinementReinfType.Other;
                            break;
                        // Any other legacy code stops the read with an exception instead of
                        // guessing a combination.
                        default:
                            throw new IXRARIXException("unexpected Strength Reduction value in legacy file.");
                    }
                }
            }
            else
            {
                // c20181003 - change to ENUM when adding new options
                mStrengthReduction = (StrengthReduction)stream.ReadInt32();
                mTransverseReinf = (ConfinementReinfType)stream.ReadInt32();
            }
        }
        #endregion

        /// <summary>
        /// Default constructor. Initializes class to have default values.
        /// </summary>
        public Criteria() : base( "vcCriteria" )
        {
            // Initialize Member Data
            mEpso = Preferences.Strain0.DoubleValue;
            mEpsu = Preferences.StrainU.DoubleValue;
            mMaximumStressFactor = Preferences.K.DoubleValue;
            mGamma = Preferences.Gamma.DoubleValue;
            mFailureStrain = FailureStrain.Epsu;
            mSlicePoints = 100;
            mSliceCount = 20;
            mCover = 1.5;
            mMeshRefinement = 500;
            mRelativeTolerance = 0.03;
            mAbsForceTol = 1.0;
            mAbsMomentTol = 12.0;

            // Rho and Omega are always sized 3, one entry each for X, Y and Z. Write, Read, Copy
            // and IsValid all rely on that length.
            mRho = new double[] {1, 1, 1};
            mOmega = new double[] {1, 1, 1};
            // The defaults here are chosen to pass IsValid. SDS must be positive, and the nodal
            // tolerance 0.0625 lies within 0.001 to 36.
            mSDS = 0.15;
            mType5Irregularity = false;
            mSeismicDesignCategory = SeismicDesignCategory.A;
            mRiskCategory = RiskCategory.II;
            mProjectTitle = "";
            mBilling = "";
            mProjectNotes = "";
            mNodalTolerance = 0.0625;
            mIgnoreOffsets = true;
            mCoordinateSystem = DefaultCoordinateSystem.Cartesian;
            mStrengthReduction = StrengthReduction.ACI;
            mTransverseReinf = ConfinementReinfType.Ties;
            mEnforceCover = false;
            mCover = 1.5;
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="dc">Object to be copied.</param>
        public Criteria(Criteria dc)
            : base(dc)
        {
            // Initialize Member Data
            mEpso = Preferences.Strain0.DoubleValue;
            mEpsu = Preferences.StrainU.DoubleValue;
            mMaximumStressFactor = Preferences.K.DoubleValue;
            mGamma = Preferences.Gamma.DoubleValue;
            mFailureStrain = FailureStrain.Epsu;
            mSlicePoints = 100;
            mSliceCount = 20;
            mCover = 1.5;
            mMeshRefinement = 500;
            mRelativeTolerance = 0.03;
            mAbsForceTol = 1.0;
            mAbsMomentTol = 12.0;

            // Copy replaces every field assigned above, so those defaults hold only in the brief
            // span before Copy runs.
            Copy( dc, false );
        }

        /// <summary>
        /// This function performs a "deep clone"... it returns
        /// a Criteria object that is a copy of this one, and as such
        /// is indpendent of this one (i.e. changing the clone doesn't
        /// affect this instance).
        /// </summary>
        /// <returns>the newly cloned Criteria object</returns>
        public Criteria DeepClone()
        {
            // The copy constructor allocates new Rho and Omega arrays, so the clone shares no
            // mutable arrays with this instance. Strings are shared but immutable.
            return new Criteria(this);
        }

        #region IModelCriteria Members

        /// <summary>
        /// Property. Indicates an assumption of the model criteria in this
        /// ConcreteSection project -- that the Global Vertical Direction is Cartesian Z.
        /// </summary>
        public IXRARIX.Core.Interfaces.Cartesian VerticalDirection
        {
            get
            {
                // This is always Z; there is no setter.
                return IXRARIX.Core.Interfaces.Cartesian.Z;
            }
        }

        /// <summary>
        /// Property. Allows the get/set of whether the default coordinate system used
        /// in the project is Cartesian or Cylindrical.
        /// </summary>
        public DefaultCoordinateSystem CoordinateSystem
        {
            get
            {
                return mCoordinateSystem;
            }
            set
            {
                CheckID();

                mCoordinateSystem = value;
            }
        }
        #endregion

        #region Data / Properties

        /// <summary>
        /// Property. Allows the get/set of Risk Category.
        /// </summary>
        public RiskCategory RiskCategory
        {
            get
            {
                return mRiskCategory;
            }
            set
            {
                CheckID();
                mRiskCategory = value;
            }
        }

        /// <summary>
        /// Property. Allows the get/set of the design spectral response acceleration
        /// parameter at short periods.
        /// </summary>
        public double SDS
        {
            get
            {
                return mSDS;
            }
            set
            {
                CheckID();
                mSDS = value;
            }
        }

        /// <summary>
        /// Property. Allows the get/set of Seismic Design Category for this structure.
        /// </summary>
        public SeismicDesignCategory SeismicDesignCategory
        {
            get
            {
                return mSeismicDesignCategory;
            }
            set
            {
                CheckID();
                mSeismicDesignCategory = value;
            }
        }

        /// <summary>
        /// Gets/sets the Type 5 structural irregularity flag for the project.
        /// </summary>
        public bool Type5Irregularity
        {
            get
            {
                return mType5Irregularity;
            }
            set
            {
                CheckID();
                mType5Irregularity = value;
            }
        }

        /// <summary>
        /// Get/setter for toggling whether to enforce cover on sections
        /// </summary>
        public bool EnforceCover
        {
            get { return mEnforceCover; }
            set { CheckID(); mEnforceCover = value; }
        }

        /// <summary>
        /// Getter/setter for section cover
        /// </summary>
        public double Cover
        {
            get { return mCover; }
            set { CheckID(); mCover = value; }
        }

        /// <summary>
        /// Property. Allows the get/set of the Overstrength factor in X.
        /// </summary>
        public double OmegaX
        {
            get
            {
                return mOmega[0];
            }
            set
            {
                CheckID();
                mOmega[0] = value;
            }
        }

        /// <summary>
        /// Proeprty. Allows the get/set of the Overstrength factor in Y.
        /// </summary>
        public double OmegaY
        {
            get
            {
                return mOmega[1];
            }
            set
            {
                CheckID();
                mOmega[1] = value;
            }
        }

        /// <summary>
        /// Property. Allows the get/set of the Overstrength factor in Z.
        /// </summary>
        public double OmegaZ
        {
            get
            {
                return mOmega[2];
            }
            set
            {
                CheckID();
                mOmega[2] = value;
            }
        }

        /// <summary>
        /// Property. Allows the get/set of the X Redundancy factor.
        /// </summary>
        public double RhoX
        {
            get
            {
                return mRho[0];
            }
            set
            {
                CheckID();
                mRho[0] = value;
            }
        }

        /// <summary>
        /// Property. Allows the get/set of the Y Redundancy factor.
        /// </summary>
        public double RhoY
        {
            get
            {
                return mRho[1];
            }
            set
            {
                CheckID();
                mRho[1] = value;
            }
        }

        /// <summary>
        /// Property. Allows the get/set of the Z Redundancy factor.
        /// </summary>
        public double RhoZ
        {
            get
            {
                return mRho[2];
            }
            set
            {
                CheckID();
                mRho[2] = value;
            }
        }

        /// <summary>
        /// Gets/sets the project title.
        /// </summary>
        public string ProjectTitle
        {
            get
            {
                return mProjectTitle;
            }
            set
            {
                CheckID();
                mProjectTitle = value;
            }
        }

        /// <summary>
        /// Gets/sets the billing information associated with the project.
        /// </summary>
        public string BillingInformation
        {
            get
            {
                return mBilling;
            }
            set
            {
                CheckID();
                mBilling = value;
            }
        }

        /// <summary>
        /// Gets/sets any project notes associated with the project.
        /// </summary>
        public string ProjectNotes
        {
            get
            {
                return mProjectNotes;
            }
            set
            {
                CheckID();
                mProjectNotes = value;
            }
        }

        /// <summary>
        /// The Nodal Tolerance affects locational connections that occur within
        /// proximal distance to one another.  Members and plates that are within
        /// node tolerance distance will automatically connect.
        /// </summary>
        public double NodalTolerance
        {
            get
            {
                return mNodalTolerance;
            }
            set
            {
                CheckID();
                mNodalTolerance = value;
            }
        }

        /// <summary>
        /// Indicates whether notional loads with alternate eccentricities are required.
        /// </summary>
        public bool NeedNotionalLoadCases
        {
            // This is always false for this project type.
            get { return false; }
        }

        /// <summary>
        /// Strain at maximum concrete compressive stress
        /// </summary>
        public double Epso
        {
            get => mEpso;
            set
            {
                CheckID();
                mEpso = value;
                // Only in Epso_Epsu mode, raising Epso to or past Epsu pushes Epsu to 1% above it,
                // which keeps IsValid's Epso < Epsu rule. For example, with Epsu 0.0025, setting
                // Epso to 0.003 makes Epsu 0.00303.
                if ( mFailureStrain == FailureStrain.Epso_Epsu )
                {
                    if ( mEpso >= mEpsu ) mEpsu = mEpso * 1.01;
                }
            }
        }

        /// <summary>
        /// Strain at ultimate concrete compressive stress
        /// </summary>
        public double Epsu
        {
            get => mEpsu;
            set
            {
                CheckID();
                // Epsu is not adjusted here. A value at or below Epso is accepted and only
                // reported by IsValid.
                mEpsu = value;
            }
        }

        /// <summary>
        /// Multiplier to fc to define maximum concrete compressive stress
        /// </summary>
        public double MaximumStressFactor
        {
            get => mMaximumStressFactor;
            set
            {
                CheckID();
                mMaximumStressFactor = value;
            }
        }

        /// <summary>
        /// The failure strain of the compression strain limit
        /// </summary>
        public FailureStrain FailureStrain
        {
            get => mFailureStrain;
            set
            {
                CheckID();
                // Changing the mode does not re-check Epso against Epsu; only the Epso setter does
                // that.
                mFailureStrain = value;
            }
        }
        /// <summary>
        /// The number of interaction points to be calculated per cross-section.
        /// </summary>
        public int SlicePoints
        {
            get { return mSlicePoints; }
            set { CheckID(); mSlicePoints = value; }
        }

        /// <summary>
        /// The number of slices to divide area enclosed by stress strain curve.
        /// </summary>
        public int SliceCount
        {
            get { return mSliceCount; }
            set { CheckID(); mSliceCount = value; }
        }

        /// <summary>
        /// Gets/sets the gamma factor used to calculate concrete stress strain curves.
        /// </summary>
        public double Gamma
        {
            get { return mGamma; }
            set { CheckID(); mGamma = value; }
        }

        /// <summary>
        /// Gets/sets the selected strength reduction factor
        /// </summary>
        public StrengthReduction StrengthReduction
        {
            get { return mStrengthReduction; }
            set { CheckID(); mStrengthReduction = value; }
        }

        /// <summary>
        /// Gets/sets the selected transverse reinforcement type
        /// </summary>
        public ConfinementReinfType TransverseReinforcement
        {
            get { return mTransverseReinf; }
            set { CheckID(); mTransverseReinf = value; }
        }

        /// <summary>
        /// Mesh refinement control
        /// </summary>
        public double MeshRefinement
        {
            get => mMeshRefinement;
            set { CheckID(); mMeshRefinement = value; }
        }
        /// <summary>
        /// Relative solver tolerance. IsValid requires it to lie strictly between 0 and 1, and the
        /// default is 0.03.
        /// </summary>
        public double RelativeTolerance
        {
            get => mRelativeTolerance;
            set { CheckID(); mRelativeTolerance = value; }
        }
        /// <summary>
        /// Absolute tolerance for force equilibrium
        /// </summary>
        public double AbsoluteForceTolerance
        {
            get => mAbsForceTol;
            set { CheckID(); mAbsForceTol = value; }
        }
        /// <summary>
        /// Absolute tolerance for moment equilibrium
        /// </summary>
        public double AbsoluteMomentTolerance
        {
            get => mAbsMomentTol;
            set { CheckID(); mAbsMomentTol = value; }
        }
        #endregion

        #region IsValid / Copy

        /// <summary>
        /// This function will determine if the given data object is considered to
        /// be valid.  If so, the return value is null, otherwise, it is a user
        /// display string indicating why it is not valid.
        /// </summary>
        /// <returns>
        /// the user display string indicating why this object is not
        /// considered valid.
        /// </returns>
        public override string IsValid()
        {
            // These asserts run before the Any checks below, which would otherwise dereference a
            // null array.
            Debugging.AssertObject(mOmega, "the array of over strength factors is missing");
            Debugging.AssertObject(mRho, "the array of redundancy factors is missing");
            Debugging.AssertCondition(mOmega.Length == 3, "the array of over strength factors is the wrong size");
            Debugging.AssertCondition(mRho.Length == 3, "the array of redundancy factors is the wrong size");

            // The checks run in order and return only the first failing message. Null means every
            // rule passed.
            if (mOmega.Any(f => f <= 0)) return "Overstrength factors must be greater than zero.";
            if (mRho.Any(f => f <= 0)) return "Redundancy factors must be greater than zero.";
            if (mSDS <= 0) return "SDS must be positive";

            // Both bounds are inclusive. They are shown to the user in the small length unit.
            if (mNodalTolerance < LOW_NODE_TOLERANCE || mNodalTolerance > HIGH_NODE_TOLERANCE)
            {
                string low = Unit.show(ETUnit.LENGTH_SMALL_UNIT, LOW_NODE_TOLERANCE, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.SHOW_UNIT);
                string high = Unit.show(ETUnit.LENGTH_SMALL_UNIT, HIGH_NODE_TOLERANCE, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.SHOW_UNIT);
                return "Nodal tolerance must be between " + low + " and " + high + " (inclusive)";
            }

            // Both strains must lie in the range greater than 0 and at most 1.0.
            if (mEpso <= 0 || mEpso > 1.0) return "Epso must be positive.";
            if (mEpsu <= 0 || mEpsu > 1.0) return "Epsu must be positive.";
            if (mEpso >= mEpsu) return "Epso must be less than Epsu.";
            if (mSliceCount < 1) return "Slice count must be at least 1.";
            // At least 3 interaction points are required; the default is 100.
            if (mSlicePoints < 3) return "Interaction Points must be at least 3.";
            if (mMaximumStressFactor <= 0) return "Maximum stress factor must be greater than zero.";
            // Gamma may be 0 but must stay below 1.
            if (mGamma< 0 || mGamma >= 1.0) return "Gamma factor must be between 0 and 1";
            // Cover is checked only when it is enforced, so a negative cover passes while
            // EnforceCover is false.
            if (mEnforceCover && mCover < 0) return "Cover must not be less than 0.";
            // Mesh refinement may be exactly 1; the default is 500.
            if (mMeshRefinement < 1) return "Mesh refinement must be greater than or equal to 1";
            if (mRelativeTolerance <= 0 || mRelativeTolerance >= 1) return "Relative solver tolerance must be between 0 and 1.";
            // The force and moment tolerances share one message, so the text alone does not say
            // which of the two failed.
            if (mAbsForceTol <= 0) return "Absolute solver tolerance must be greater than zero.";
            if (mAbsMomentTol <= 0) return "Absolute solver tolerance must be greater than zero.";

            return null;
        }

        public override void PrivateProjectAssignment( IBaseData d )
        {
            // The base assignment runs before Copy. Copy then reads every field of t, so d must be
            // a Criteria.
            Criteria t = d as Criteria;
            base.PrivateProjectAssignment( t );

            Copy( t, true );
        }

        private void Copy(Criteria crit, bool privateProjectAssignment)
        {
            // New arrays are allocated so that this instance never shares Rho or Omega with crit.
            // crit's arrays need at least 3 entries.
            mRho = new double[3];
            mOmega = new double[3];
            for (int i = 0; i < 3; i++)
            {
                mRho[i] = crit.mRho[i];
                mOmega[i] = crit.mOmega[i];
            }

            mSDS = crit.mSDS;
            mType5Irregularity = crit.mType5Irregularity;
            mSeismicDesignCategory = crit.mSeismicDesignCategory;
            mRiskCategory = crit.mRiskCategory;

            mProjectTitle = crit.mProjectTitle;
            mBilling = crit.mBilling;
            mProjectNotes = crit.mProjectNotes;
            mNodalTolerance = crit.mNodalTolerance;
            mIgnoreOffsets = crit.mIgnoreOffsets;
            mCoordinateSystem = crit.mCoordinateSystem;

            // Epso and Epsu are copied as a pair without going through the Epso setter, so no 1%
            // adjustment is applied during a copy.
            mEpso = crit.mEpso;
            mEpsu = crit.mEpsu;
            mMaximumStressFactor = crit.mMaximumStressFactor;
            mFailureStrain = crit.mFailureStrain;
            mSlicePoints = crit.mSlicePoints;
            mSliceCount = crit.mSliceCount;
            mGamma = crit.mGamma;

            mStrengthReduction = crit.mStrengthReduction;
            mTransverseReinf = crit.mTransverseReinf;

            mEnforceCover = crit.mEnforceCover;
            mCover = crit.mCover;

            mMeshRefinement = crit.mMeshRefinement;
            mRelativeTolerance = crit.mRelativeTolerance;
            mAbsForceTol = crit.mAbsForceTol;
            mAbsMomentTol = crit.mAbsMomentTol;
        }

        #endregion
    }
}
