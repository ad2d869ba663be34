/*
 * Holds the settings for a linear copy: how many copies to make and the X and Y offset between
 * consecutive copies, shown as editable properties under one category. Each setter stores a new
 * value only when it differs from the current one. IsValid checks the combination and returns an
 * error message, or null when the settings can be used.
 */
using System;
using System.ComponentModel;

using IXRARIX.Core.Utility;
using IXRARIX.Data;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    public class LinearPattern : UIObject
    {
        int mCopies;
        double mSpacingX;
        double mSpacingY;

        /// <summary>
        /// The defaults give zero copies with 240 spacing along X only, so a new instance fails
        /// IsValid until Copies is raised to at least one.
        /// </summary>
        public LinearPattern()
        {
            mCopies = 0;
            mSpacingX = 240.0;
            mSpacingY = 0.0;
            return;
        }

        [DisplayName("Number of copies")]
        [Category("Linear Copy")]
        [Description("The number of copies to make.")]
        public int Copies
        {
            get { return mCopies; }
            set
            {
                if (mCopies != value)
                {
                    mCopies = value;
                }
            }
        }

        [DisplayName("Spacing in X")]
        [Category("Linear Copy")]
        [IXRARIX.Core.Utility.Reflection.Units(Core.Units.ETUnit.LENGTH_SMALL_UNIT)]
        [Description("The spacing between each copy in the global X direction")]
        public double SpacingX
        {
            get { return mSpacingX; }
            set
            {
                // The comparison goes through DoubleUtility.Equals rather than ==, so a value the
                // utility treats as equal leaves the stored spacing unchanged.
                if (!DoubleUtility.Equals(mSpacingX, value))
                {
                    mSpacingX = value;
                }
            }
        }

        [DisplayName("Spacing in Y")]
        [Category("Linear Copy")]
        [IXRARIX.Core.Utility.Reflection.Units(Core.Units.ETUnit.LENGTH_SMALL_UNIT)]
        [Description("The spacing between each copy in the global Y direction")]
        public double SpacingY
        {
            get { return mSpacingY; }
            set
            {
                if (!DoubleUtility.Equals(mSpacingY, value))
                {
                    mSpacingY = value;
                }
            }
        }

        /// <summary>
        /// Returns the first problem found as a user-facing message, or null when valid, and checks
        /// the copy count before the spacing. Example: Copies 3 with SpacingX 0.005 and SpacingY
        /// -0.008 fails, because both spacings count as zero under the 1e-2 tolerance.
        /// </summary>
        public string IsValid()
        {
            if (mCopies < 1)
            {
                return ("Please specify at least one copy.");
            }

            if (DoubleUtility.IsZeroWithTolerance(mSpacingX, 1e-2) &&
                DoubleUtility.IsZeroWithTolerance(mSpacingY, 1e-2))
            {
                return ("Please specify a non-zero spacing distance.");
            }

            return (null);
        }
    }
}
