/*
 * Starts the application: OnStartup shows a startup UI, optionally hooks crash handlers, sets up
 * product and licensing data, then either runs a validation pass or lets the controller start and
 * opens the main window. Any unhandled exception goes through SendCrashReport, which ends the
 * process.
 */
using System;
using System.CodeDom.Compiler;
using System.Windows;
using System.Windows.Threading;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Graphics;
using IXRARIX.ConcreteSection.Management;
using IXRARIX.Core.Licensing;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Management;
using IXRARIX.Licensing;
using IXRARIX.UI.Controls;
using IXRARIX.UI.Utilities;
using IXRARIX.UI.Validation;
using IXRARIX.ConcreteSection.Validation;

namespace IXRARIX.ConcreteSection
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
      #region private fields
        /// <summary>
        /// Assigned first in OnStartup, so it is null before startup runs.
        /// </summary>
        private StartupUI<Change> StartUp;
      #endregion

      #region public properties
        /// <summary>
        /// Reads through StartUp, so using it before OnStartup throws NullReferenceException.
        /// </summary>
        public System.IO.BinaryReader UIStream { get { return StartUp.Reader; } }
      #endregion

      #region event handlers
        private void OnStartup(object sender, StartupEventArgs e)
        {
          StartUp = new StartupUI<Change>("ConcreteSection");
          // The handlers are attached only when HandleCrashes returns true.
          if (CrashHandler.HandleCrashes())
          {
            Application.Current.DispatcherUnhandledException += OnDispatcherUnhandledException;
            AppDomain.CurrentDomain.UnhandledException += OnUnhandledExceptionEventHandler;
          }
          // With explicit shutdown, closing the startup UI or the main window does not end the
          // application; only Shutdown() or a process exit does.
          Application.Current.ShutdownMode = ShutdownMode.OnExplicitShutdown;
          UIAssignment.SetUI();
          Product.Construct(IXRARIXProduct.CS, "ConcreteSection", 4, "4.00.0003", new DateTime(2025, 7, 1), "0E6D");
          LicensingServices.CommercialStartup(false);

          // The validation path closes the startup UI, passes null instead of the arguments to
          // Startup, and returns without creating a main window.
          if (Validator.Process.WantValidationMode(e.Args))
          {
            StartUp.Close();
            Management.CS.Controller.SetUI(ValidationUI.Instance);
            Management.CS.Controller.Startup(null);
            ValidationActions.AddCommands();
            Validator.Process.RunValidation(Controller<Project, Change>.ProductName, ValidationActions.Open, new string[] { Management.CS.FileExtension });
            return;
          }
          Management.CS.Controller.SetUI(StartUp);
          // Shutdown is required here because of the explicit shutdown mode.
          if (Management.CS.Controller.Startup(e.Args) == LaunchAction.Exit)
          {
            Shutdown();
            return;
          }
          StartUp.Close();
          var main = new MainWindow();
          MainWindow = main;
          main.Show();
          LicensingServices.ShowStartupUI(main);
        }

        protected override void OnExit(ExitEventArgs e)
        {
          LicensingServices.OnExit();
        }

        private void OnDispatcherUnhandledException(object sender, DispatcherUnhandledExceptionEventArgs e)
        {
          SendCrashReport(e.Exception);
        }

        private void OnUnhandledExceptionEventHandler(object sender, UnhandledExceptionEventArgs e)
        {
          SendCrashReport(e.ExceptionObject as Exception);
        }    
        
        private void SendCrashReport(Exception ex)
        {
          // Detached so that an exception raised while reporting does not re-enter this handler.
          Current.DispatcherUnhandledException -= OnDispatcherUnhandledException;
          Log.Error(string.Format("Crash: Graphic view is {0}", GraphicsViewport.ActiveViewType));
          Management.CS.Controller.ReportCrash(ex);
          // Environment.Exit skips WPF's normal shutdown, so OnExit does not run on this path.
          Environment.Exit(-1);
        }
      #endregion
    }
}
