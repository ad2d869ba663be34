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

        bool IsControlKeyDown { get; }
        bool IsShiftKeyDown { get; }

        /// <summary>
        /// Lets the user edit the preferences and the settings.
        /// </summary>
        void ShowPreferencesUI(IXRARIX.Data.Preferences.UserPreferences prefs, IXRARIX.Data.Preferences.UserPreferences settings);
    }
}
