/*
 * Validation command named TossResults that deletes every analysis result through the Controller.
 * It ignores its tokens and always returns null.
 */
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.UI.Validation;

namespace IXRARIX.ConcreteSection.Validation
{
    /// <summary>
    /// Clears all analytical results from the project.
    /// </summary>
    public class TossResultsAction : SynchronousActionCommand
    {        
        public TossResultsAction()
            : base("TossResults")
        {
        }

        protected override string Validate(System.Collections.Generic.IReadOnlyList<string> tokens)
        {
            Controller.DeleteAllResults();
            return null;
        }
    }
}
