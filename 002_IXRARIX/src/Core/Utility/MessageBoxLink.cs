using System;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// How WPF-free code asks the user a question or warns them. The UI assigns its message boxes
    /// at start (UIAssignment.SetUI); until then, as in a run without a UI, a question is answered
    /// Cancel or No and a warning goes to the log.
    /// </summary>
    public static class MessageBoxLink
    {
        /// <summary>
        /// (message, caption): true for Yes, false for No, null for Cancel.
        /// </summary>
        public static Func<string, string, bool?> AskYesNoOrCancel = (message, caption) => Unasked<bool?>(message, null);

        /// <summary>
        /// (message, caption): true for Yes.
        /// </summary>
        public static Func<string, string, bool> AskYesOrNo = (message, caption) => Unasked(message, false);

        /// <summary>
        /// (message, caption).
        /// </summary>
        public static Action<string, string> ShowWarning = (message, caption) => Log.Warning(message);

        private static T Unasked<T>(string question, T answer)
        {
            Log.Warning("No UI to ask \"" + question + "\"; answered " + (answer?.ToString() ?? "Cancel"));
            return answer;
        }
    }
}
