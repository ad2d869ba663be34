using System.Collections.Generic;
using System.Threading.Tasks;

namespace IXRARIX.UI.Validation
{
    /// <summary>
    /// A validation action whose check finishes at once.
    /// </summary>
    public abstract class SynchronousActionCommand : ActionCommand
    {
        protected SynchronousActionCommand(string name)
            : base(name)
        {
        }

        public sealed override Task<string> ValidateAsync(IReadOnlyList<string> tokens)
        {
            return Task.FromResult(Validate(tokens));
        }

        /// <summary>
        /// Runs the check of one script line.
        /// </summary>
        /// <returns>Null when the check passes; otherwise why it failed.</returns>
        protected abstract string Validate(IReadOnlyList<string> tokens);
    }
}
