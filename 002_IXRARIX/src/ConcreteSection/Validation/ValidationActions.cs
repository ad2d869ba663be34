/*
 * Static entry points for a validation run. Open loads a project file and reports failure as a
 * message string, and AddCommands registers the ConcreteSection actions with Validator.Process.
 */
using static IXRARIX.ConcreteSection.Management.CS;
using IXRARIX.UI.Validation;

namespace IXRARIX.ConcreteSection.Validation
{
    public class ValidationActions
    {
        /// <summary>
        /// Opens the desired project.
        /// </summary>
        public static string Open(string filePath)
        {
            // Success returns null and failure returns a message, the same string-or-null form
            // that the Validate methods use.
            if (!Controller.OpenProject(filePath, false, false, false))
            {
                return "Failed to open project.";
            }

            return null;
        }

        /// <summary>
        /// Adds the various commands for the respective validation actions.
        /// </summary>
        public static void AddCommands()
        {
            // Open for the Project.
            Validator.Process.AddAction(new AnalyzeAction());            
            Validator.Process.AddAction(new TossResultsAction());

            // Results
            Validator.Process.AddAction(new ConcreteResultAction());            
            Validator.Process.AddAction(new ReinforcementAction());
            Validator.Process.AddAction(new CrackedResultAction());
            Validator.Process.AddAction(new UncrackedPropertiesAction());
            Validator.Process.AddAction(new InitialStiffnessProperties());
            Validator.Process.AddAction(new UnityCheckAction());
        }
    }
}
