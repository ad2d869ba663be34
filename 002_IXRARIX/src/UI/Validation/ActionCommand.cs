using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace IXRARIX.UI.Validation
{
    /// <summary>
    /// A validation action: the command a script line starts with, and the check it runs over the
    /// line's tokens.
    /// </summary>
    public abstract class ActionCommand
    {
        /// <summary>
        /// Relative difference up to which an actual value passes for the expected one.
        /// </summary>
        public const double RelativeTolerance = 1e-3;

        /// <summary>
        /// Difference up to which a value passes for an expected value at or near zero.
        /// </summary>
        public const double AbsoluteTolerance = 1e-6;

        /// <param name="name">The command that starts the script lines of this action.</param>
        protected ActionCommand(string name)
        {
            Name = name;
        }

        public string Name { get; }

        /// <summary>
        /// Runs the check of one script line.
        /// </summary>
        /// <param name="tokens">The line's tokens, the command first.</param>
        /// <returns>Null when the check passes; otherwise why it failed.</returns>
        public abstract Task<string> ValidateAsync(IReadOnlyList<string> tokens);

        #region Helpers

        /// <summary>
        /// The answer of a failed check.
        /// </summary>
        protected string Fail(string message)
        {
            return $"{Name}: {message}";
        }

        /// <summary>
        /// Null when the line has the count of tokens, the command included.
        /// </summary>
        protected string CheckNumberOfTokens(IReadOnlyList<string> tokens, int count)
        {
            return tokens.Count == count ? null : Fail($"Expected {count} tokens but the line has {tokens.Count}.");
        }

        /// <summary>
        /// Null when the actual value is within the tolerance of the expected one.
        /// </summary>
        protected string ValidateValue(double expected, double actual)
        {
            var allowed = Math.Max(RelativeTolerance * Math.Max(Math.Abs(expected), Math.Abs(actual)), AbsoluteTolerance);
            return Math.Abs(actual - expected) <= allowed ? null : Fail($"Expected {expected} but the value is {actual}.");
        }

        #endregion
    }
}
