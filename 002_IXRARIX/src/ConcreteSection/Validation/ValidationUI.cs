/*
 * Implements the broadcaster and messenger interfaces without any user interface, for use during
 * validation. Only BroadcastChangeMessage does anything, by raising MessageEvent. The status,
 * stream and preferences methods are empty, the key-state queries report false, and the methods
 * that would need user input or view state throw an IXRARIXException.
 */
using System;
using System.IO;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.Data;
using IXRARIX.Data.Management;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Preferences;

namespace IXRARIX.ConcreteSection.Validation
{
    public class ValidationUI : IMessageBroadcaster<Change>, IMessenger
    {
        /// <summary>
        /// The single instance is created when the class is first used, and the private constructor
        /// prevents any other.
        /// </summary>
        public static ValidationUI Instance => mInstance;

        // Singleton
        private static readonly ValidationUI mInstance = new ValidationUI();

        private ValidationUI()
        {
        }

        #region IMessageBroadcaster
        public event EventHandler<Change> MessageEvent;

        public void BroadcastChangeMessage(Change change)
        {
            // The null-conditional call makes broadcasting a no-op when there are no subscribers.
            MessageEvent?.Invoke(this, change);
        }

        public void BroadcastFailure(string message)
        {
        }

        public void BroadcastMessage(string format, params object[] args)
        {
        }

        public void BroadcastBusy(bool expectLong)
        {
        }

        public void BroadcastReady()
        {
        }

        public bool IsControlKeyDown => false;

        public bool IsShiftKeyDown => false;

        #endregion IMessageBroadcaster

        #region IMessenger

        public void ReadUI(BinaryReader stream)
        {
        }

        public void WriteUI(BinaryWriter stream)
        {
        }

        public void WriteImageUI(BinaryWriter stream)
        {
        }

        public void ShowPreferencesUI(UserPreferences prefs, UserPreferences settings)
        {
        }

        /// <summary>
        /// This throws instead of answering, so any code path that asks the user a question during
        /// validation surfaces as an exception rather than getting a default answer.
        /// </summary>
        public bool AskQuestion(string format, params object[] args)
        {
            throw new IXRARIXException(Msg("AskQuestion"));
        }

        public int? AskMultipleChoice(string question, string[] options)
        {
            throw new IXRARIXException(Msg("AskMultipleChoice"));
        }

        public void GetPosition(out double x, out double y)
        {
            throw new IXRARIXException(Msg("GetPosition"));
        }

        public bool IsObjectVisible(BaseData dataItem)
        {
            throw new IXRARIXException(Msg("IsObjectVisible"));
        }

        /// <summary>
        /// For example, Msg("GetPosition") gives "Shouldn't call GetPosition during validation."
        /// </summary>
        private string Msg(string funcName)
        {
            return $"Shouldn't call {funcName} during validation.";
        }

        public bool IsVisibleForDelete(BaseData dataItem)
        {
            throw new IXRARIXException(Msg("IsVisibleForDelete"));
        }

        #endregion IMessenger
    }
}
