using System;
using System.Windows;
using System.Windows.Controls;
using IXRARIX.Core.Pipeline;

namespace IXRARIX.UI.Controls
{
    /// <summary>
    /// A small window that follows a task's progress: the task, its current step, a bar and the
    /// pipeline's status, with a Cancel button when the task can be cancelled. Progress may change
    /// on any thread; the window updates on its own.
    /// </summary>
    public class ProgressDialog : Window
    {
        #region Fields
        private readonly IEventTaskProgress mProgress;
        private readonly TextBlock mName = new TextBlock { FontWeight = FontWeights.Bold };
        private readonly TextBlock mMessage = new TextBlock { TextTrimming = TextTrimming.CharacterEllipsis };
        private readonly ProgressBar mBar = new ProgressBar { Height = 16, Minimum = 0, Maximum = 1, Margin = new Thickness(0, 6, 0, 6) };
        private readonly TextBlock mStatus = new TextBlock();
        #endregion

        #region Constructors
        /// <param name="progress">The progress to follow.</param>
        /// <param name="ownerBounds">The window it is centred over.</param>
        /// <param name="canCancel">Whether to offer Cancel; the progress must then be a CancelTaskProgress.</param>
        public ProgressDialog(IEventTaskProgress progress, Rect ownerBounds, bool canCancel)
        {
            mProgress = progress;

            Title = "Working...";
            Width = 360;
            SizeToContent = SizeToContent.Height;
            ResizeMode = ResizeMode.NoResize;
            WindowStyle = WindowStyle.ToolWindow;
            ShowInTaskbar = false;
            Topmost = true;
            WindowStartupLocation = WindowStartupLocation.Manual;
            Left = ownerBounds.Left + (ownerBounds.Width - Width) / 2;
            Top = ownerBounds.Top + ownerBounds.Height / 2 - 60;

            var panel = new StackPanel { Margin = new Thickness(12) };
            panel.Children.Add(mName);
            panel.Children.Add(mMessage);
            panel.Children.Add(mBar);
            panel.Children.Add(mStatus);
            if (canCancel)
            {
                var cancel = new Button { Content = "Cancel", Width = 80, HorizontalAlignment = HorizontalAlignment.Right, Margin = new Thickness(0, 8, 0, 0), IsCancel = true };
                cancel.Click += (s, e) =>
                {
                    (mProgress as CancelTaskProgress)?.Cancel();
                    cancel.IsEnabled = false;
                };
                panel.Children.Add(cancel);
            }
            Content = panel;

            mProgress.Changed += OnProgressChanged;
            Closed += (s, e) => mProgress.Changed -= OnProgressChanged;
            UpdateDisplay();
        }
        #endregion

        #region Methods
        private void OnProgressChanged(object sender, EventArgs e)
        {
            Dispatcher.BeginInvoke(new Action(UpdateDisplay));
        }

        private void UpdateDisplay()
        {
            mName.Text = mProgress.Name ?? "";
            mMessage.Text = mProgress.Message ?? "";
            mBar.IsIndeterminate = mProgress.Cycle;
            mBar.Value = Math.Max(0, Math.Min(1, mProgress.Fraction));
            mStatus.Text = mProgress.Status ?? "";
        }
        #endregion
    }
}
