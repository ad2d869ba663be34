/*
 * Defines validation commands for a scripted run over a concrete section project. One command
 * starts an analysis and waits for its outcome through message events. The others read values from
 * the project held by Controller and compare them with an expected number taken from the command's
 * tokens. The shared base class supplies lookups for result cases, named objects and reinforcement
 * results, and can either check a value or store it as a variable for later commands. A null
 * return marks a passed or completed step, and a string carries the failure.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using IXRARIX.UI.Validation;
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.ConcreteSection.Data;
using System.Diagnostics;
using System.Collections.Immutable;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Data.Structure;
using System.IO;
using IXRARIX.Core.Engineering;
using IXRARIX.Core.Engineering.Results;
using IXRARIX.Core.Utility;
using IXRARIX.Data;
using System.Linq;

namespace IXRARIX.ConcreteSection.Validation
{
    //-- Usage Example --
    //cs AnalyzeAction
    public class AnalyzeAction : ActionCommand
    {
        public AnalyzeAction() : base("Analyze")
        {
        }

        /// <summary>
        /// Runs an analysis and passes when the outcome matches what the tokens expect, where any
        /// extra token means failure is expected. For example, a failed run with two tokens returns
        /// null, while a successful run with two tokens reports that it succeeded unexpectedly.
        /// </summary>
        public override async Task<string> ValidateAsync(IReadOnlyList<string> tokens)
        {
            string result = await AnalyzeTask();
            // A matching outcome gives null; an unexpected failure returns the failure message,
            // and an unexpected success returns its own message.
            return (Failed(result) == ExpectedToFail(tokens)) ? null : (Failed(result)) ? result : "Analysis succeeded unexpectedly.";

        }

        private async Task<string> AnalyzeTask()
        {
            return await AnalyzeAsync(2);
        }

        /// <summary>
        /// The returned task completes from message events rather than from RunAnalysis itself, and
        /// the handler is removed at the first final state so that it sets the result once.
        /// </summary>
        private Task<string> AnalyzeAsync(int timeOutMinutes)
        {
            Controller.RunAnalysis();

            var tcs = new TaskCompletionSource<string>();
            // Declared as null first so the lambda can refer to itself when it unsubscribes.
            EventHandler<Change> handler = null;

            handler = (s, change) =>
            {
                RunState runState = OnChange(change);

                // Waiting changes are ignored. The first Failed or Success detaches the handler
                // and completes the task with a message or with null.
                if (runState != RunState.Waiting)
                {
                    ValidationUI.Instance.MessageEvent -= handler;
                    // TrySetResult does not throw if the task has already completed.
                    tcs.TrySetResult(runState == RunState.Failed ? "Analysis failed." : null);
                }
            };

            ValidationUI.Instance.MessageEvent += handler;


            return tcs.Task;
        }


        private enum RunState { Waiting, Failed, Success };

        /// <summary>
        /// Maps one change to a run state. Meshing and area-load stages can only fail or keep
        /// waiting, while the analysis-done stage succeeds only when the project holds analysis
        /// info. Any other change type leaves the run waiting.
        /// </summary>
        private static RunState OnChange(Change change)
        {
            switch (change.Type)
            {
                case ChangeType.MeshingDone:
                case ChangeType.AreaLoadsDone:
                    return (change.ErrorMsg != null) ? RunState.Failed : RunState.Waiting;
                case ChangeType.AnalysisDone:
                    return (change.ErrorMsg != null) ? RunState.Failed :
                           (Controller.Project.AnalysisInfo != null) ? RunState.Success :
                           RunState.Waiting;
                default:
                    return RunState.Waiting;
            }
        }
        /// <summary>
        /// Any token beyond the command itself marks the analysis as expected to fail; the extra
        /// token's text is not inspected.
        /// </summary>
        private bool ExpectedToFail(IReadOnlyList<string> tokens)
        {
            return tokens.Count > 1;
        }

        /// <summary>
        /// A message that is null, empty or whitespace counts as success.
        /// </summary>
        private bool Failed(string analysisMsg)
        {
            return !string.IsNullOrWhiteSpace(analysisMsg);
        }
    }

    //-- Usage Example --
    //cs BaseResultAction
    public abstract class BaseResultAction : SynchronousActionCommand
    {
        public BaseResultAction(string command) : base(command)
        {
        }
        #region HelperMethods

        /// <summary>
        /// Lowercases both sides before comparing, giving true or false on a match, or null when
        /// checkString is null or matches neither; ("Yes", "yes", "no") gives true.
        /// </summary>
        protected bool? CheckTrueFalseInput(string checkString, string trueString, string falseString)
        {
            return checkString?.ToLower() == trueString.ToLower() ? true :
                   checkString?.ToLower() == falseString.ToLower() ? false :
                   (bool?)null;

        }

        /// <summary>
        /// Returns null when the token is usable, otherwise a failure for blank input or for a
        /// token that does not start with Unity, ignoring case.
        /// </summary>
        protected string CheckUnityTokenForError(string token)
        {
            if (string.IsNullOrWhiteSpace(token))
            {
                return Fail("No valid string parameters available to check.");
            }
            else if (!token.StartsWith("Unity", StringComparison.InvariantCultureIgnoreCase))
            {
                return Fail("Unknown parameter. Expected token to start with 'Unity' but got " + token + " instead.");
            }
            return null;
        }

        /// <summary>
        /// A token that is exactly Unity comes back unchanged. Any other token is lowercased and
        /// has every "unity " removed, so "Unity MomentX" becomes "momentx".
        /// </summary>
        protected string StripUnityFromToken(string tokenWithUnity)
        {
            if (!String.Equals(tokenWithUnity, "Unity", StringComparison.InvariantCultureIgnoreCase))
            {
                return tokenWithUnity.ToLower().Replace("unity ", "");
            }
            return tokenWithUnity;
        }

        /// <summary>
        /// Matches full names ignoring case under the current culture; returns the first match, or
        /// null when none matches.
        /// </summary>
        protected ResultCase GetResultCase(string resultCaseName)
        {
            return Controller.Project.Results.FirstOrDefault(rc => rc.FullName.Equals(resultCaseName, StringComparison.CurrentCultureIgnoreCase));
        }

        /// <summary>
        /// Searches only selectable objects of type T, with whole-word matching turned off; the
        /// first match wins, and null means none matched.
        /// </summary>
        protected T ObjectByName<T>(string name) where T : BaseData
        {
            return Controller.Project.AllSelectableObjects.OfType<T>().FirstOrDefault(obj => NameComparer.AreEqual(obj, name, matchWholeWord: false));
        }

        /// <summary>
        /// Returns the first result whose reinforcement equals modelObject, or null if the case
        /// holds none.
        /// </summary>
        protected ReinforcementResult GetResult(ResultCase resultCase, Reinforcement modelObject)
        {
            return resultCase.ReinforcementResults.FirstOrDefault(result => result.Reinforcement == modelObject);
        }

        /// <summary>
        /// Creates an empty map whose keys ignore case, so entries added to it later can be found
        /// with any casing.
        /// </summary>
        protected static ImmutableDictionary<string, T> GetMap<T>()
        {
            return ImmutableDictionary.Create<string, T>(StringComparer.InvariantCultureIgnoreCase);
        }

        protected double GetExtremeResult(ResultRange results, bool wantMax)
        {
            return wantMax ? results.Max : results.Min;
        }

        /// <summary>
        /// When validate is false, the token is a variable name and actual is stored under it for
        /// later commands, returning null. When validate is true, the token is parsed as a number
        /// and compared with actual.
        /// </summary>
        protected string ValidateOrStore(string expectedToken, bool validate, double actual)
        {
            if (!validate)
            {
                //store the value for later
                if (Validator.Process.IsVariableNameInvalid(expectedToken))
                {
                    return Fail("Invalid variable name (" + expectedToken + ")");
                }
                Validator.Process.StoreVariable(expectedToken, actual);
                return null;
            }
            //test the value
            var expected = expectedToken.TryParse();
            if (!expected.HasValue)
            {
                return Fail("Unable to parse the expected value (" + expectedToken + ").");
            }
            return ValidateValue(expected.Value, actual);
        }
        #endregion

    }

    //-- Usage Example --
    //cs UnityCheckAction
    public class UnityCheckAction : BaseResultAction
    {
        public UnityCheckAction() : base("UnityCheck")
        {
        }

        /// <summary>
        /// Checks the token count against four, then reads tokens[1] as the property, tokens[2] as
        /// the case and tokens[3] as the expected number.
        /// </summary>
        protected override string Validate(IReadOnlyList<string> tokens)
        {
            //e.g. ResultCase UnityCheck InteractionMx "EL Minimum" -1702

            string error = CheckNumberOfTokens(tokens, 4);
            if (!string.IsNullOrEmpty(error))
            {
                return error;
            }

            string propertyName = tokens[1];
            string caseName = tokens[2];
            double? expected = tokens[3].TryParse();

            if (!expected.HasValue)
            {
                return Fail("Unable to parse the expected value (" + tokens[3] + ").");
            }

            // A null here covers a missing unity check, an unknown property and an absent value.
            double? actual = GetValue(caseName, propertyName);
            if (!actual.HasValue)
            {
                return Fail("Unable to retrieve '" + propertyName + "' for Result case '" + caseName + "'.");
            }
            return ValidateValue(expected.Value, actual.Value);
        }

        private double? GetValue(string caseName, string propertyName)
        {

            // Takes the first unity check whose demand case name matches, ignoring case; any later
            // check with the same name is never reached.
            var unityCheck = (from u in Controller.Project.UnityChecks
                              where string.Equals(u.Demand.CaseName, caseName, StringComparison.OrdinalIgnoreCase)
                              select u).FirstOrDefault();

            if (unityCheck == null)
            {
                return null;
            }

            // Property names are trimmed and lowercased, so " InteractionMx " selects the X of the
            // nearest interaction point.
            switch (propertyName.Trim().ToLowerInvariant())
            {
                case "momentunity":
                    return unityCheck.MomentUnity;
                case "momentresultant":
                    return unityCheck.Demand?.ResultantMoment;
                case "interactionmx":
                    return unityCheck.NearestInteractionPoint?.X;
                case "interactionmy":
                    return unityCheck.NearestInteractionPoint?.Y;
                default:
                    return null;
            }
        }
    }

    //-- Usage Example --
    //cs ConcreteResultAction
    public class ConcreteResultAction : BaseResultAction
    {
        public ConcreteResultAction() : base("ConcreteResult")
        {
        }
        /// <summary>
        /// Accepts two forms. Three tokens, StressResult and a case, only check that stress data
        /// exists. Four tokens, a type, a case and a value, compare one value of the case's
        /// concrete result.
        /// </summary>
        protected override string Validate(IReadOnlyList<string> tokens)
        {
            // Any other count is reported through the four-token count message.
            if (tokens.Count != 3 && tokens.Count != 4)
            {
                //Invalid number of parameters.
                return CheckNumberOfTokens(tokens, 4);
            }
            string resultType = tokens[1];
            // The case is looked up before the form is decided, so both forms fail the same way on
            // an unknown case.
            ResultCase result = GetResultCase(tokens[2]);

            if (result == null)
            {
                return Fail("Unable to find Result case '" + tokens[2] + "' in the project.");
            }

            //We accept ConcreteResult StressResult <ResultCase> for consistency with the UI and for easier reading of this validator
            if (tokens.Count == 3 && string.Equals(resultType, "StressResult", StringComparison.OrdinalIgnoreCase))
            {
                if (result.ConcreteResult == null)
                {
                    return Fail("No Stress Result data found for Result Case '" + tokens[2] + "'.");
                }
                return null;
            }
            if (tokens.Count == 4)
            {
                double? actualResultValue = ParseResultValue(resultType, result);

                if (!actualResultValue.HasValue)
                {
                    return Fail("Unable to parse or retrieve the ResultType '" + resultType + "'.");
                }

                double? expectedResultValue = tokens[3].TryParse();
                if (!expectedResultValue.HasValue)
                {
                    return Fail("Unable to parse the expected value (" + tokens[3] + ").");
                }

                return ValidateValue(expectedResultValue.Value, actualResultValue.Value);
            }
            // Reached with three tokens whose type is not StressResult.
            return Fail("Invalid ConcreteResult command format.");
        }

        /// <summary>
        /// Every key reads from ConcreteResult, and offset maps to D. A case without a concrete
        /// result gives null, and so does an unknown key.
        /// </summary>
        private static double? ParseResultValue(string sKey, ResultCase result)
        {
            switch (sKey?.ToLowerInvariant())
            {
                case "alpha":
                    return result.ConcreteResult?.Alpha;
                case "offset":
                    return result.ConcreteResult?.D;
                case "tangentk":
                    return result.ConcreteResult?.TangentK;
                case "curvature":
                    return result.ConcreteResult?.Curvature;
                default:
                    return null;
            }
        }

    }

    //-- Usage Example --
    //cs CrackedResultAction
    public class CrackedResultAction : BaseResultAction
    {
        public CrackedResultAction() : base("CrackedResults")
        {
        }

        /// <summary>
        /// Reads from the project's single set of cracked results rather than from a named case:
        /// tokens[1] selects the value and tokens[2] is the expected number.
        /// </summary>
        protected override string Validate(IReadOnlyList<string> tokens)
        {
            //e.g. ResultCase CrackedResults Mox 180

            string error = CheckNumberOfTokens(tokens, 3);
            if (!string.IsNullOrEmpty(error))
            {
                return error;
            }

            string resultType = tokens[1];

            double? actualResultValue = ParseResultValue(resultType);
            if (!actualResultValue.HasValue)
            {
                return Fail("Unable to parse the ResultType");
            }

            double? expectedResultValue = tokens[2].TryParse();
            if (!expectedResultValue.HasValue)
            {
                return Fail("Unable to parse the expected value (" + tokens[2] + ").");
            }
            return ValidateValue(expectedResultValue.Value, actualResultValue.Value);
        }

        /// <summary>
        /// Keys are lowercased before matching, so MoX and mox select the same value; an unknown
        /// key gives null, which Validate reports as an unparsable type.
        /// </summary>
        private double? ParseResultValue(string sKey)
        {
            switch (sKey.ToLower())
            {
                case "mox":
                    return Controller.Project.CrackedResults.Mox;
                case "moxn":
                    return Controller.Project.CrackedResults.Moxn;
                case "moy":
                    return Controller.Project.CrackedResults.Moy;
                case "moyn":
                    return Controller.Project.CrackedResults.Moyn;
                case "po":
                    return Controller.Project.CrackedResults.Po;
                case "to":
                    return Controller.Project.CrackedResults.To;
                case "pbplusx":
                    return Controller.Project.CrackedResults.PbPlusX;
                case "mbplusx":
                    return Controller.Project.CrackedResults.MbPlusX;
                case "pbminusx":
                    return Controller.Project.CrackedResults.PbMinusX;
                case "mbminusx":
                    return Controller.Project.CrackedResults.MbMinusX;
                case "pbplusy":
                    return Controller.Project.CrackedResults.PbPlusY;
                case "mbplusy":
                    return Controller.Project.CrackedResults.MbPlusY;
                case "pbminusy":
                    return Controller.Project.CrackedResults.PbMinusY;
                case "mbminusy":
                    return Controller.Project.CrackedResults.MbMinusY;
                default:
                    return null;
            }
        }
    }
}
