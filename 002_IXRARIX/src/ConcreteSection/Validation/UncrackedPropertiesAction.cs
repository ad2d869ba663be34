/*
 * Validation command that compares one property of the project's uncracked results with an
 * expected value. It takes three tokens: tokens[1] names the property and tokens[2] is the
 * expected number. The property lookup happens before the expected value is parsed, and either
 * failure returns a Fail message; otherwise ValidateValue makes the comparison.
 */
using System;
using System.Collections.Generic;
using IXRARIX.ConcreteSection.Data.Analysis;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.Core.Utility;

namespace IXRARIX.ConcreteSection.Validation
{
    /// <summary>
    /// Validation of an Uncracked Section analysis.
    /// </summary>
    public class UncrackedPropertiesAction : BaseResultAction
    {
        public UncrackedPropertiesAction()
            : base("UncrackedProperties")
        {            
        }

        protected override string Validate(IReadOnlyList<string> tokens)
        {
            string numTokensCheck = CheckNumberOfTokens(tokens, 3);
            if (!string.IsNullOrEmpty(numTokensCheck))
            {
                return numTokensCheck;
            }

            // Parse the desired value from the results.
            double? resultValue = ParseResultValue(tokens[1]);
            if (!resultValue.HasValue)
            {
                return Fail("Unable to parse the PropertyName");
            }

            // Parse the expected value.
            double? expectedValue = DoubleUtility.TryParse(tokens[2]);
            if (!expectedValue.HasValue)
            {
                return Fail($"Unable to parse the expected value ({tokens[2]}).");
            }

            // Perform the validation of the given values.
            return ValidateValue(expectedValue.Value, resultValue.Value);
        }

        /// <summary>
        /// The key is lowercased before matching, so "MxCrTop" and "mxcrtop" both reach MxCrTop.
        /// Each case reads its value directly from Controller.Project.UncrackedResults at call
        /// time.
        /// </summary>
        private double? ParseResultValue(string sKey)
        {
            switch (sKey.ToLower())
            {
                case "n":
                    return Controller.Project.UncrackedResults.n;
                    
                case "area":
                    return Controller.Project.UncrackedResults.Area;

                case "xcg":
                    return Controller.Project.UncrackedResults.Xcg;

                case "ycg":
                    return Controller.Project.UncrackedResults.Ycg;                    

                case "ix":
                    return Controller.Project.UncrackedResults.Ix;

                case "iy":
                    return Controller.Project.UncrackedResults.Iy;

                case "ixy":
                    return Controller.Project.UncrackedResults.Ixy;

                case "sxplus":
                    return Controller.Project.UncrackedResults.SxPlus;

                case "sxminus":
                    return Controller.Project.UncrackedResults.SxMinus;

                case "syplus":
                    return Controller.Project.UncrackedResults.SyPlus;

                case "syminus":
                    return Controller.Project.UncrackedResults.SyMinus;

                case "fcr":
                    return Controller.Project.UncrackedResults.fcr;

                case "mxcrtop":
                    return Controller.Project.UncrackedResults.MxCrTop;

                case "mxcrbottom":
                    return Controller.Project.UncrackedResults.MxCrBottom;

                case "mycrright":
                    return Controller.Project.UncrackedResults.MyCrRight;

                case "mycrleft":
                    return Controller.Project.UncrackedResults.MyCrLeft;
            }

            return null;
        }
    }
}
