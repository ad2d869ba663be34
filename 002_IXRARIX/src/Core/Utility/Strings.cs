/*
 * Fixed user-facing texts for creating, opening and saving project files: a default file name, the
 * examples folder name, assertion and error messages, and the prompt to save a modified project.
 */
namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// Texts of the project file handling.
    /// </summary>
    public static class Strings
    {
        public const string AnonymousFileName = "Untitled";
        public const string AssertFileNameAndPath = "A file name and path must be given.";
        public const string AssertOpenArguments = "Give either a file name and path or a start folder, not both.";
        public const string ExamplesFolder = "Examples";
        public const string FileNotFoundInSaveAs = "The file or its folder could not be found.";
        public const string InvalidFileName = "The file name is not valid: ";
        public const string QuestionSaveModifiedProject = "The project has been modified. Do you want to save the changes?";
        /// <summary>
        /// Format strings for string.Format: {0} takes the file and {1} the reason the save or open
        /// failed.
        /// </summary>
        public const string ErrorSavingFile = "The file {0} could not be saved: {1}";
        public const string ErrorOpeningFile = "The file {0} could not be opened: {1}";
    }
}
