/*
 * A startup control that binds to itself. When it loads, it reads the show-at-startup preference,
 * refills the recent-file list from the controller and builds one button per example file.
 * Selecting a recent file, the browse, blank, quick-shape and example buttons all go through
 * Management.CS.Controller to open or create a project, and the checkbox writes the preference
 * back. After a blank or quick-shape project is created, the main window's tabbed frame is zoomed
 * to show everything.
 */
#nullable enable

using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using IXRARIX.UI;
using IXRARIX.UI.Controls;
using IXRARIX.UI.Utilities;

#pragma warning disable CS8618 // Non-nullable variable must contain a non-null value when exiting constructor. Consider declaring as nullable.

namespace IXRARIX.ConcreteSection.Controls
{
   /// <summary>
   /// Interaction logic for StartupScreen.xaml
   /// </summary>
   public partial class StartupScreen : UserControl, INotifyPropertyChanged
   {
      private readonly ObservableCollection<RecentFileItem> mRecentFileList = new();
      /// <summary>
      /// Built once per instance from the static helper, so every StartupScreen gets its own
      /// collection; SetupExampleProjects turns it into buttons.
      /// </summary>
      private readonly ObservableCollection<RecentFileItem> mExampleFileList = SetupExampleFiles();

      /// <summary>
      /// Stays null until the Loaded handler copies the stored preference in.
      /// </summary>
      private bool? mShowStartupScreen = null;

      public StartupScreen()
      {
         // Set before InitializeComponent so the XAML bindings resolve against this control's own
         // properties.
         DataContext = this;
         InitializeComponent();
         Loaded += StartupScreen_Loaded;
      }

      public ObservableCollection<RecentFileItem> RecentFileList => mRecentFileList;

      public ObservableCollection<RecentFileItem> ExampleFileList => mExampleFileList;

      /// <summary>
      /// The setter raises no change notification, so code that assigns it must call
      /// OnPropertyChanged itself, as the Loaded handler does.
      /// </summary>
      public bool? ShowStartupScreenPreference
      {
         get => mShowStartupScreen;
         set => mShowStartupScreen = value;
      }

      private void StartupScreen_Loaded(object sender, RoutedEventArgs e)
      {
         ShowStartupScreenPreference = Data.Preferences.ShowStartupScreen.BoolValue;
         // Needed because the property setter above does not notify, so without it the checkbox
         // would not show the loaded value.
         OnPropertyChanged(nameof(ShowStartupScreenPreference));
         UpdateRecentFileList();
         SetupExampleProjects();
      }

      private void ListBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
      {
         if (sender is ListBox listBox
             && listBox.SelectedItem is RecentFileItem recentItem) {
            Management.CS.Controller.OpenProject(recentItem.FilePath);
            // Clearing the selection lets the same entry be picked again later. The
            // SelectionChanged it raises has a null SelectedItem, which the pattern check above
            // ignores.
            listBox.SelectedItem = null;
         }
      }

      private void CheckBox_Changed(object sender, RoutedEventArgs e)
      {
         // An indeterminate checkbox (IsChecked null) leaves the stored preference unchanged.
         if (sender is CheckBox checkBox
             && checkBox.IsChecked is { } hasCheck)
            Data.Preferences.ShowStartupScreen.BoolValue = hasCheck;
      }

      private void BrowseButtonClick(object sender, RoutedEventArgs e) => Management.CS.Controller.OpenProject();

      /// <summary>
      /// The boundary function only returns true and adds nothing, so this makes an empty project
      /// and then selects an existing Area if there is one.
      /// </summary>
      private void BlankButtonClick(object sender, RoutedEventArgs e)
         => AddBoundaryToProject(() => true);

      private void NewRectangleClick(object sender, RoutedEventArgs e)
         => QuickAdd(Dialogs.CSModelType.Rectangle);

      private void NewCircleClick(object sender, RoutedEventArgs e)
         => QuickAdd(Dialogs.CSModelType.Circle);

      private void NewTeeClick(object sender, RoutedEventArgs e)
         => QuickAdd(Dialogs.CSModelType.Tee);

      private void NewSpandrelClick(object sender, RoutedEventArgs e)
         => QuickAdd(Dialogs.CSModelType.Spandrel);

      private void NewWallClick(object sender, RoutedEventArgs e)
         => QuickAdd(Dialogs.CSModelType.Wall);

      private void NewEncasedRectangleClick(object sender, RoutedEventArgs e)
         => QuickAdd(Dialogs.CSModelType.EncasedRectangle);

      private void NewEncasedCircleClick(object sender, RoutedEventArgs e)
         => QuickAdd(Dialogs.CSModelType.EncasedCircle);

      private void QuickAdd(Dialogs.CSModelType type)
      {
         // This is null unless the control sits in a Grid whose parent is the MainWindow. In that
         // case SetupGrid is skipped, but the zoom below still uses
         // Application.Current.MainWindow.
         var mainWindow = (Parent as Grid)?.Parent as MainWindow;

         // Short-circuits: the dialog opens only if NewProject returns true, and a cancelled
         // dialog (null result) or a false QuickAdd skips the grid setup and zoom.
         if (Management.CS.Controller.NewProject()
             && Dialogs.QuickShapeDialog.Show(type, mainWindow) is { } result
             && Management.CS.Controller.QuickAdd(result)) {
            mainWindow?.SetupGrid();
            ((MainWindow)Application.Current.MainWindow).TabbedWindowFrame.ZoomWindowToAll();
         }
      }

      /// <summary>
      /// The return values of NewProject and addBoundaryFunc are not checked, so the selection and
      /// zoom steps run whatever they return.
      /// </summary>
      private static void AddBoundaryToProject(Func<bool> addBoundaryFunc)
      {
         Mouse.SetCursor(Cursors.Wait);
         Management.CS.Controller.NewProject();
         addBoundaryFunc.Invoke();

         // Picks the first Area among the selectable model objects; with none, the selection is
         // left unchanged.
         var boundary = Management.CS.Controller.Project.AllSelectableModelObjects.OfType<Data.Structure.Area>().FirstOrDefault();
         if (boundary != null)
            Management.CS.Controller.ChangeSelection((IXRARIX.Data.BaseData)boundary);

         ((MainWindow)Application.Current.MainWindow).TabbedWindowFrame.ZoomWindowToAll();
         // Replaces the wait cursor set at the start of the method.
         Mouse.UpdateCursor();
      }

      private void TrainingVideoClick(object sender, RoutedEventArgs e)
         => UICommands.ViewTraining.Execute(null, this);

      /// <summary>
      /// Refills the same collection in place, so bindings to RecentFileList see Clear and Add
      /// notifications rather than a new object.
      /// </summary>
      public void UpdateRecentFileList()
      {
         RecentFileList.Clear();
         foreach (var fileItem in RecentFileExtensions.Items(Management.CS.Controller.RecentFiles))
            RecentFileList.Add(fileItem);
      }

      private static ObservableCollection<RecentFileItem> SetupExampleFiles()
         => RecentFileExtensions.SetupExampleFiles(Management.CS.FileExtension);

      private void SetupExampleProjects()
      {
         // Cleared first because Loaded can fire more than once, for example when the control is
         // reloaded, and the buttons would otherwise be duplicated.
         mExampleProjWrapPanel.Children.Clear();
         foreach (var item in ExampleFileList)
            mExampleProjWrapPanel.Children.Add(StartupUtilities.CreateGrid(item, ExampleFileButtonClick));
      }

      private static void ExampleFileButtonClick(object sender, RoutedEventArgs e)
      {
         if (sender is StartupUtilities.ExampleButton button)
            Management.CS.Controller.OpenProject(button.Item.FilePath, true);
      }

      public event PropertyChangedEventHandler? PropertyChanged;

      private void OnPropertyChanged(string? propertyName = null)
         => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
   }
}
