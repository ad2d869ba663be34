using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using IXRARIX.Core.Licensing;
using IXRARIX.Core.Pipeline;
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.Management
{
    /// <summary>
    /// The program's controller: it holds the open project and its file, runs every command the
    /// user gives, keeps the undo and redo levels, and sends the changes to the user interface.
    /// </summary>
    /// <remarks>
    /// Each command runs against the project and returns its change. Before it runs, the project
    /// is written to memory in the project file format; an undo level is that image. A command
    /// that fails is taken back from the image, so a half-done edit never stays. A command that
    /// leaves the image as it was adds no undo level.
    /// </remarks>
    public abstract class Controller<TProject, TChange>
        where TProject : class, IProject<TChange>
        where TChange : class, IChange
    {
        protected TProject mCurrentProject;
        protected IMessageBroadcaster<TChange> mUI;

        /// <summary>
        /// Null until start-up; the session report it sends at exit.
        /// </summary>
        protected UserMetrics mUserMetrics;

        private ProjectFile mFile;
        private readonly Stack<UndoLevel> mUndo = new Stack<UndoLevel>();
        private readonly Stack<UndoLevel> mRedo = new Stack<UndoLevel>();
        private readonly List<string> mRecentFiles = new List<string>();

        public static string ProductName => Product.Information.Name;

        public static string MajorVersion => Product.Information.MajorVersion.ToString();

        #region Program overrides

        protected abstract TProject MakeProject();
        protected abstract TChange MakeProjectChange();
        protected abstract TChange MakeDataChange();
        protected abstract TChange MakeSaveChange();

        /// <summary>
        /// Loads the program's data; false stops the start-up.
        /// </summary>
        protected abstract bool InitializeData();

        protected abstract LaunchAction ProcessCommandLine(string[] args);

        /// <summary>
        /// Writes the open project, with the user interface's layout when asked, as a project file.
        /// </summary>
        protected abstract void Write(BinaryWriter stream, bool writeLayout, int filter);

        protected abstract void Write(TProject proj, BinaryWriter stream, bool writeLayout);

        /// <summary>
        /// Reads a project file into the open project; returns an error, or null.
        /// </summary>
        protected abstract string Read(BinaryReader stream);

        protected abstract string GetLastOpenPath();
        protected abstract void SetLastOpenPath(string defaultPath);
        protected abstract void LoadSettings();
        protected abstract void SaveSettings();

        #endregion

        #region Start-up

        public void SetUI(IMessageBroadcaster<TChange> ui)
        {
            mUI = ui;
        }

        /// <summary>
        /// Loads the program's data, then opens what the command line asks for.
        /// </summary>
        public LaunchAction Startup(string[] args)
        {
            mUserMetrics = new UserMetrics(ProductName);
            if (!InitializeData())
                return LaunchAction.Exit;

            // The settings are loaded now; the recent files come from them.
            mRecentFiles.Clear();
            mRecentFiles.AddRange(HistoryFiles.RecentFiles.Text.Split('|', StringSplitOptions.RemoveEmptyEntries));
            return ProcessCommandLine(args);
        }

        /// <summary>
        /// Runs one step of the initialization; false when it failed.
        /// </summary>
        protected bool Initialize(Func<bool> initialize) => initialize();

        /// <summary>
        /// Builds the shape library on a worker thread, so start-up need not wait for it.
        /// </summary>
        protected void LoadShapesAsync() => System.Threading.Tasks.Task.Run(() => IXRARIX.Data.Shapes.Database.ShapeDatabase.DB.Shapes.Count);

        /// <summary>
        /// Runs one step of the initialization that reports the problems it met; false when there
        /// were any.
        /// </summary>
        protected bool Initialize(Func<IReadOnlyList<BaseDataError>> initialize) => CheckErrors(initialize());

        /// <summary>
        /// Logs the problems and tells the user of each; true when there are none.
        /// </summary>
        protected bool CheckErrors(IEnumerable<BaseDataError> errors)
        {
            var list = errors?.ToList() ?? new List<BaseDataError>();
            foreach (var error in list)
            {
                Log.Error(error.ToString());
                mUI.BroadcastFailure(error.ToString());
            }
            return list.Count == 0;
        }

        /// <summary>
        /// Logs the crash and writes the open project to the recovery file, which the next start
        /// offers to open.
        /// </summary>
        public void ReportCrash(Exception ex)
        {
            // ex is null when the thrown object was no Exception.
            Log.Error("Crash: " + string.Join(" / ", ex.GetExceptionMessages()) + "\n" + ex?.StackTrace);
            if (!IsProjectOpen)
                return;

            using (var stream = new FileStream(RecoveryFile.Instance.CrashProtectionPath(FileExtension), FileMode.Create, FileAccess.Write))
            using (var writer = new BinaryWriter(stream))
            {
                Write(mCurrentProject, writer, false);
            }
        }

        #endregion

        #region Project file

        public bool IsProjectOpen => mCurrentProject != null;

        /// <summary>
        /// The name of the project's file without folder and extension; null until it is saved.
        /// </summary>
        public string CurrentFileName => IsProjectOpen && !string.IsNullOrEmpty(mFile.CurrentName) ? mFile.CurrentName : null;

        public string FullFileName => mFile?.FullFileName;

        public IReadOnlyList<string> RecentFiles => mRecentFiles;

        public IEventTaskProgress CurrentProgress => mCurrentProject?.Progress;

        /// <summary>
        /// The program's controller names its file extension in a static FileExtension property.
        /// </summary>
        private string FileExtension =>
            (string)GetType().GetProperty("FileExtension", BindingFlags.Public | BindingFlags.Static | BindingFlags.FlattenHierarchy)?.GetValue(null);

        private ProjectFile MakeProjectFile()
            => new ProjectFile(FileExtension, ProductName + " Project", ProductName, (s, filter) => Write(s, true, filter), Read);

        /// <summary>
        /// Closes the open project (asking to save it) and starts an empty one.
        /// </summary>
        public bool NewProject()
        {
            if (!CloseProject(ProjectFile.CloseOption.AskToSave))
                return false;

            mFile = MakeProjectFile();
            mCurrentProject = MakeProject();
            BroadcastProjectChange();
            return true;
        }

        /// <summary>
        /// Opens a project file; without a path the user picks one in the open dialog. An example
        /// opens without its name, so saving it asks for a new one. On failure no project is open
        /// and the user is told why.
        /// </summary>
        public bool OpenProject(string filePath = null, bool asExample = false, bool addToRecentFiles = true, bool askToSave = true)
        {
            if (!CloseProject(askToSave ? ProjectFile.CloseOption.AskToSave : ProjectFile.CloseOption.SilentForceClose))
                return false;

            string startFolder = null;
            if (filePath == null && !asExample)
            {
                LoadSettings();
                // The settings on file may not hold the files added since they were saved.
                StoreRecentFiles();
                startFolder = GetLastOpenPath();
            }

            var file = MakeProjectFile();
            mCurrentProject = MakeProject();
            if (!file.Open(filePath, startFolder, asExample))
            {
                mCurrentProject = null;
                if (file.LastError != null)
                    mUI.BroadcastFailure(file.LastError);
                BroadcastProjectChange();
                return false;
            }

            mFile = file;
            if (filePath == null && !asExample)
            {
                SetLastOpenPath(file.DefaultPath);
                SaveSettings();
            }

            if (asExample)
                mFile.Close(ProjectFile.CloseOption.SilentForceClose);
            else if (addToRecentFiles)
                AddRecentFile(mFile.FullFileNameAndPath);

            mCurrentProject.RestartAllWork();
            BroadcastProjectChange();
            return true;
        }

        public bool SaveProject() => IsProjectOpen && AfterSave(mFile.Save());

        /// <summary>
        /// Saves under a new name; without a path the user picks one in the save dialog.
        /// </summary>
        public bool SaveProjectAs(string filePath)
        {
            if (!IsProjectOpen)
                return false;

            return AfterSave(mFile.SaveAs(ref filePath, Enumerable.Empty<string>()));
        }

        private bool AfterSave(bool saved)
        {
            if (saved)
            {
                AddRecentFile(mFile.FullFileNameAndPath);
                mUI.BroadcastChangeMessage(MakeSaveChange());
            }
            else if (mFile?.LastError != null)
            {
                mUI.BroadcastFailure(mFile.LastError);
            }
            return saved;
        }

        /// <summary>
        /// Closes the open project; with AskToSave, a cancel keeps it open and returns false.
        /// </summary>
        public bool CloseProject(ProjectFile.CloseOption option)
        {
            if (!IsProjectOpen)
                return true;

            if (!mFile.Close(option))
                return false;

            mCurrentProject.StopAllWork();
            mCurrentProject = null;
            mUndo.Clear();
            mRedo.Clear();
            BroadcastProjectChange();
            return true;
        }

        /// <summary>
        /// Marks the project as changed, so closing it asks to save.
        /// </summary>
        public void SetModificationWarning()
        {
            mFile?.SetModificationWarning();
        }

        private void AddRecentFile(string path)
        {
            mRecentFiles.RemoveAll(p => string.Equals(p, path, StringComparison.OrdinalIgnoreCase));
            mRecentFiles.Insert(0, path);
            int count = HistoryFiles.HistoryFileCount.IntValue;
            if (mRecentFiles.Count > count)
                mRecentFiles.RemoveRange(count, mRecentFiles.Count - count);
            StoreRecentFiles();
        }

        private void StoreRecentFiles() => HistoryFiles.RecentFiles.SetValue(string.Join("|", mRecentFiles));

        /// <summary>
        /// Shows the user's data folder (preferences, log, layouts) in the file browser.
        /// </summary>
        public void OpenCustomDataFolder()
        {
            var folder = Path.GetDirectoryName(DataFolders.GetCustomerFilePath("Log.txt"));
            Process.Start(new ProcessStartInfo(folder) { UseShellExecute = true });
        }

        #endregion

        #region Commands

        protected bool Command(string name, Func<TChange> func, bool expectLong = false)
            => Command(UndoRedoLevel.Model, name, func, expectLong);

        protected bool Command<T1>(string name, Func<T1, TChange> func, T1 a1, bool expectLong = false)
            => Command(UndoRedoLevel.Model, name, () => func(a1), expectLong);

        protected bool Command<T1, T2>(string name, Func<T1, T2, TChange> func, T1 a1, T2 a2, bool expectLong = false)
            => Command(UndoRedoLevel.Model, name, () => func(a1, a2), expectLong);

        protected bool Command<T1, T2, T3>(string name, Func<T1, T2, T3, TChange> func, T1 a1, T2 a2, T3 a3, bool expectLong = false)
            => Command(UndoRedoLevel.Model, name, () => func(a1, a2, a3), expectLong);

        protected bool Command<T1>(UndoRedoLevel level, string name, Func<T1, TChange> func, T1 a1, bool expectLong = false)
            => Command(level, name, () => func(a1), expectLong);

        protected bool Command<T1, T2>(UndoRedoLevel level, string name, Func<T1, T2, TChange> func, T1 a1, T2 a2, bool expectLong = false)
            => Command(level, name, () => func(a1, a2), expectLong);

        protected bool Command<T1, T2, T3>(UndoRedoLevel level, string name, Func<T1, T2, T3, TChange> func, T1 a1, T2 a2, T3 a3, bool expectLong = false)
            => Command(level, name, () => func(a1, a2, a3), expectLong);

        /// <summary>
        /// Runs one command: false, with the project as it was before, when it fails.
        /// </summary>
        protected bool Command(UndoRedoLevel level, string name, Func<TChange> func, bool expectLong = false)
        {
            if (!IsProjectOpen)
                return false;

            Log.Information("Start Command: " + name);
            var before = Image(mCurrentProject);

            TChange change;
            BroadcastBusy(expectLong);
            try
            {
                change = func();
            }
            finally
            {
                BroadcastReady();
            }

            if (change.ErrorMsg != null)
            {
                Log.Warning(name + " failed: " + change.ErrorMsg);
                Restore(before, level);
                mUI.BroadcastFailure(change.ErrorMsg);
                BroadcastProjectChange();
                return false;
            }

            if (!Image(mCurrentProject).SequenceEqual(before))
            {
                mUndo.Push(new UndoLevel(name, level, before));
                mRedo.Clear();
                SetModificationWarning();
            }

            mUI.BroadcastChangeMessage(change);
            return true;
        }

        protected void BroadcastBusy(bool expectLong) => mUI.BroadcastBusy(expectLong);

        protected void BroadcastReady() => mUI.BroadcastReady();

        protected void BroadcastProjectChange() => mUI.BroadcastChangeMessage(MakeProjectChange());

        public void ChangeSelection(BaseData item)
        {
            if (IsProjectOpen)
                mUI.BroadcastChangeMessage(mCurrentProject.ChangeSelection(item, mUI.IsControlKeyDown, mUI.IsShiftKeyDown));
        }

        public void ChangeSelection(IEnumerable<BaseData> items)
        {
            if (IsProjectOpen)
                mUI.BroadcastChangeMessage(mCurrentProject.ChangeSelection(items, mUI.IsControlKeyDown));
        }

        /// <summary>
        /// Drops the mesh and all results; nothing runs until the next edit or RunAnalysis.
        /// </summary>
        public void DeleteAllResults()
        {
            if (!IsProjectOpen)
                return;
            mCurrentProject.BlastAllWork();
            mUI.BroadcastChangeMessage(MakeDataChange());
        }

        /// <summary>
        /// Runs meshing and analysis again from the start; the results come as change messages.
        /// </summary>
        public void RunAnalysis()
        {
            if (!IsProjectOpen)
                return;
            mCurrentProject.RestartAllWork();
            mUI.BroadcastChangeMessage(MakeDataChange());
        }

        #endregion

        #region Undo and redo

        public bool CanUndo => mUndo.Count > 0;

        public bool CanRedo => mRedo.Count > 0;

        /// <summary>
        /// The names of the commands that can be undone, the last one first.
        /// </summary>
        public IEnumerable<string> UndoItems => mUndo.Select(u => u.Name);

        public IEnumerable<string> RedoItems => mRedo.Select(u => u.Name);

        public bool Undo() => Undo(1);

        public bool Redo() => Redo(1);

        /// <summary>
        /// Takes back the last count commands.
        /// </summary>
        public bool Undo(int count) => Step(mUndo, mRedo, count);

        /// <summary>
        /// Makes again the last count commands that were undone.
        /// </summary>
        public bool Redo(int count) => Step(mRedo, mUndo, count);

        /// <summary>
        /// Each step puts the project's present image on the other stack, then brings back the
        /// image of the level; the work is kept up to the level's stage.
        /// </summary>
        private bool Step(Stack<UndoLevel> from, Stack<UndoLevel> to, int count)
        {
            if (!IsProjectOpen || count < 1 || from.Count < count)
                return false;

            for (int i = 0; i < count; i++)
            {
                var level = from.Pop();
                to.Push(new UndoLevel(level.Name, level.Level, Image(mCurrentProject)));
                Restore(level.Image, level.Level);
            }

            SetModificationWarning();
            BroadcastProjectChange();
            return true;
        }

        /// <summary>
        /// The project written to memory as a project file, without the layout.
        /// </summary>
        private byte[] Image(TProject project)
        {
            using (var stream = new MemoryStream())
            {
                using (var writer = new BinaryWriter(stream))
                {
                    Write(project, writer, false);
                }
                return stream.ToArray();
            }
        }

        /// <summary>
        /// Replaces the open project by one read from image. The new project takes over the work
        /// of the old one where the level allows it, otherwise it runs the work again.
        /// </summary>
        private void Restore(byte[] image, UndoRedoLevel level)
        {
            var old = mCurrentProject;
            mCurrentProject = MakeProject();
            using (var reader = new BinaryReader(new MemoryStream(image)))
            {
                Read(reader);
            }

            switch (level)
            {
                case UndoRedoLevel.Reporting:
                    mCurrentProject.JumpAll(old);
                    break;
                case UndoRedoLevel.Design:
                    mCurrentProject.JumpToDesign(old);
                    break;
                default:
                    mCurrentProject.RestartAllWork();
                    break;
            }
            old.StopAllWork();
        }

        private class UndoLevel
        {
            public UndoLevel(string name, UndoRedoLevel level, byte[] image)
            {
                Name = name;
                Level = level;
                Image = image;
            }

            public string Name { get; }
            public UndoRedoLevel Level { get; }
            public byte[] Image { get; }
        }

        #endregion
    }
}
