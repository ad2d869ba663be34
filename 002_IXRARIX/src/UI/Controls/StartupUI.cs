using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;
using IXRARIX.Data;
using IXRARIX.Data.Management;
using IXRARIX.Data.Preferences;
using IXRARIX.UI.Dialogs;

namespace IXRARIX.UI.Controls
{
    /// <summary>
    /// The splash shown while the program starts, and the controller's user interface until the
    /// main window exists: it shows what the controller is doing, reports failures and asks its
    /// questions. When a project is opened from the command line, its window layout is kept in
    /// Reader for the main window to read.
    /// </summary>
    public class StartupUI<T> : Window, IMessageBroadcaster<T>
    {
        #region Fields
        private readonly string mProductName;
        private readonly TextBlock mStatus;
        private byte[] mLayout;
        private BinaryReader mReader;
        #endregion

        #region Constructors
        public StartupUI(string productName)
        {
            mProductName = productName;
            Title = productName;
            Width = 420;
            SizeToContent = SizeToContent.Height;
            WindowStyle = WindowStyle.None;
            ResizeMode = ResizeMode.NoResize;
            WindowStartupLocation = WindowStartupLocation.CenterScreen;
            ShowInTaskbar = false;
            BorderBrush = Brushes.Gray;
            BorderThickness = new Thickness(1);

            mStatus = new TextBlock { Text = "Starting...", Margin = new Thickness(0, 12, 0, 0) };
            var panel = new StackPanel { Margin = new Thickness(24) };
            panel.Children.Add(new TextBlock { Text = productName, FontSize = 24, FontWeight = FontWeights.Bold });
            panel.Children.Add(mStatus);
            Content = panel;

            Show();
            DrawNow();
        }
        #endregion

        #region Properties
        /// <summary>
        /// The window layout of the project opened at start, or null when none was read.
        /// </summary>
        public BinaryReader Reader => mReader;
        #endregion

        #region Methods
        /// <summary>
        /// The start runs on this window's thread, so the window is drawn before it goes on.
        /// </summary>
        private void DrawNow()
        {
            Dispatcher.Invoke(DispatcherPriority.Render, new Action(() => { }));
        }

        private void ShowStatus(string text)
        {
            mStatus.Text = text;
            DrawNow();
        }
        #endregion

        #region IMessageBroadcaster
        /// <summary>
        /// There are no views to tell yet.
        /// </summary>
        public void BroadcastChangeMessage(T change)
        {
        }

        public void BroadcastFailure(string message)
        {
            BroadcastReady();
            MessageBox.Show(this, message, mProductName, MessageBoxButton.OK, MessageBoxImage.Warning);
        }

        public void BroadcastMessage(string format, params object[] args)
        {
            MessageBox.Show(this, string.Format(format, args), mProductName, MessageBoxButton.OK, MessageBoxImage.Information);
        }

        public void BroadcastBusy(bool expectLong)
        {
            if (expectLong)
            {
                Mouse.OverrideCursor = Cursors.Wait;
            }
            ShowStatus("Loading...");
        }

        public void BroadcastReady()
        {
            Mouse.OverrideCursor = null;
            ShowStatus("Ready");
        }

        public bool IsControlKeyDown => Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl);

        public bool IsShiftKeyDown => Keyboard.IsKeyDown(Key.LeftShift) || Keyboard.IsKeyDown(Key.RightShift);
        #endregion

        #region IMessenger
        /// <summary>
        /// The layout is the last block of a project file, so the rest of the stream is kept as it
        /// is, for the main window.
        /// </summary>
        public void ReadUI(BinaryReader stream)
        {
            using (var copy = new MemoryStream())
            {
                stream.BaseStream.CopyTo(copy);
                mLayout = copy.ToArray();
            }
            mReader = new BinaryReader(new MemoryStream(mLayout, false));
        }

        /// <summary>
        /// A project saved before the main window exists keeps the layout it was opened with.
        /// </summary>
        public void WriteUI(BinaryWriter stream)
        {
            if (mLayout != null)
            {
                stream.Write(mLayout);
            }
        }

        public bool AskQuestion(string format, params object[] args)
        {
            return MessageBox.Show(this, string.Format(format, args), mProductName, MessageBoxButton.OKCancel, MessageBoxImage.Question) == MessageBoxResult.OK;
        }

        public int? AskMultipleChoice(string question, string[] options)
        {
            var dialog = new MultipleChoice(this, mProductName, question, options);
            return dialog.ShowDialog() == true ? dialog.Choice : (int?)null;
        }

        public void ShowPreferencesUI(UserPreferences prefs, UserPreferences settings)
        {
            new UserPreferencesDialog(mProductName + " Preferences", prefs, settings, null) { Owner = this }.ShowDialog();
        }

        /// <summary>
        /// No view shows the model yet: the origin.
        /// </summary>
        public void GetPosition(out double x, out double y)
        {
            x = 0;
            y = 0;
        }

        /// <summary>
        /// No view filters the model yet, so every object is visible.
        /// </summary>
        public bool IsObjectVisible(BaseData dataItem)
        {
            return true;
        }

        public bool IsVisibleForDelete(BaseData dataItem)
        {
            return true;
        }
        #endregion
    }
}
