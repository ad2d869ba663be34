using System;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// The message boxes that code without a user interface of its own shows. The user interface
    /// assigns the hooks at start; until it does, nothing is shown: a question is answered with
    /// Cancel (null) or No, and a warning is only logged.
    /// </summary>
    public static class MessageBoxLink
    {
        public static Func<string, string, bool?> YesNoOrCancel = (message, caption) => NoUI(message);
        public static Func<string, string, bool> YesOrNo = (message, caption) => NoUI(message) ?? false;
        public static Action<string, string> Warning = (message, caption) => NoUI(message);

        /// <summary>
        /// True for Yes, false for No, null for Cancel.
        /// </summary>
        public static bool? AskYesNoOrCancel(string message, string caption) => YesNoOrCancel(message, caption);

        public static bool AskYesOrNo(string message, string caption) => YesOrNo(message, caption);

        public static void ShowWarning(string message, string caption) => Warning(message, caption);

        private static bool? NoUI(string message)
        {
            Log.Warning("No user interface to show: " + message);
            return null;
        }
    }
}
