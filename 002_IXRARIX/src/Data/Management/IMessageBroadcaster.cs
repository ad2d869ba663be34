namespace IXRARIX.Data.Management
{
    /// <summary>
    /// The user interface as the controller sees it: it takes the change messages of the
    /// project, failures and notes, the busy and ready states, and tells which modifier keys are
    /// down when the user selects.
    /// </summary>
    public interface IMessageBroadcaster<T> : IMessenger
    {
        void BroadcastChangeMessage(T change);
        void BroadcastFailure(string message);
        void BroadcastMessage(string format, params object[] args);
        void BroadcastBusy(bool expectLong);
        void BroadcastReady();

        /// <summary>
        /// Shows the preferences dialog over the user's preferences and the program's settings.
        /// </summary>
        void ShowPreferencesUI(Preferences.UserPreferences prefs, Preferences.UserPreferences settings);

        bool IsControlKeyDown { get; }
        bool IsShiftKeyDown { get; }
    }
}
