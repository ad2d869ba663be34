/*
 * Tracks one project document on disk: its folder, base name and unsaved-changes flag, and drives
 * open, save, save-as and close through caller-supplied stream callbacks. Save falls back to
 * SaveAs when there is no name, and SaveAs can ask the static save dialog delegate for a path, as
 * Open can ask the open dialog delegate. Both store the new folder and name before WriteFile or
 * ReadFile run, because those build their path from FullFileNameAndPath. Every read and write goes
 * through LoadFileContents, which resets, records and logs lastError, and Close reads the flag to
 * decide whether to offer saving.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;

namespace IXRARIX.Core.Utility
{
    public class ProjectFile : IReadonlyProjectFile
    {
        private readonly string IsChangedWarning;

        /// <summary>
        /// Set by SetModificationWarning, cleared only after a successful save or open, and read by
        /// Close to decide whether to ask about saving.
        /// </summary>
        private bool fileChanged;
        private string defaultPath;
        /// <summary>
        /// Base name without extension; null before any open or save and after Close, which makes
        /// FullFileNameAndPath null.
        /// </summary>
        private string currentName;
        private string lastError;


        public enum CloseOption
        {
            AskToSave, // Ask to save changes, Cancel keeps the file open
            AskToSaveMustClose, // Ask to save changes, the file is closed in any case
            SilentForceClose // Close without asking
        }

        public delegate string OpenDelegate(IReadonlyProjectFile file, string directoryPath);
        public delegate string SaveAsDelegate(IReadonlyProjectFile file, IEnumerable<string> extraFilters, out int filterIndex);

        /// <summary>
        /// Called with the writer and the filter index chosen in the save dialog, or 0 for a plain
        /// Save.
        /// </summary>
        private readonly Action<BinaryWriter, int> saveToStream;
        /// <summary>
        /// Returns null on success or an error message, which becomes lastError and makes the read
        /// fail.
        /// </summary>
        private readonly Func<BinaryReader, string> loadFromStream;

        public ProjectFile(string fileExtension, string fileDescription, string isChangedWarning, Action<BinaryWriter, int> saveToStream, Func<BinaryReader, string> loadFromStream)
        {
            FileExtension = fileExtension; FileDescription = fileDescription; IsChangedWarning = isChangedWarning;
            this.saveToStream = saveToStream; this.loadFromStream = loadFromStream;
        }

        public string FileExtension { [MethodImpl(MethodImplOptions.NoInlining)] get; }
        public string FileDescription { [MethodImpl(MethodImplOptions.NoInlining)] get; }

        public string DefaultPath { [MethodImpl(MethodImplOptions.NoInlining)] get { return defaultPath; } [MethodImpl(MethodImplOptions.NoInlining)] set { defaultPath = value; } }
        public string CurrentName { [MethodImpl(MethodImplOptions.NoInlining)] get { return currentName; } }
        public string LastError { [MethodImpl(MethodImplOptions.NoInlining)] get { return lastError; } }

        /// <summary>
        /// A null or empty name yields Strings.AnonymousFileName; otherwise FileExtension is
        /// appended, whatever extension the chosen path had.
        /// </summary>
        public string FullFileName { [MethodImpl(MethodImplOptions.NoInlining)] get { return CurrentName != null && CurrentName.Length > 0 ? CurrentName + FileExtension : Strings.AnonymousFileName; } } 
        public string FullFileNameAndPath { [MethodImpl(MethodImplOptions.NoInlining)] get { return CurrentName != null ? Path.Combine(DefaultPath, FullFileName) : null; } }

        // Force store warning flag
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void SetModificationWarning() { fileChanged = true; }

        // Save and clear warning flag
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool Save()
        {
            bool saved; string path = "";

            // No name yet: the empty path makes SaveAs show the save dialog.
            if (string.IsNullOrWhiteSpace(CurrentName))
                saved = SaveAs(ref path, Enumerable.Empty<string>());
            else if (saved = WriteFile(0))
                fileChanged = false;

            return saved;
        }

        public static ProjectFile.OpenDelegate ShowOpenFileDialog;
        public static ProjectFile.SaveAsDelegate ShowSaveAsFileDialog;

        // Save with custom name and clear warning flag
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool SaveAs(ref string fileNameAndPath, int filter)
        {
            bool saved = false;

            Debugging.AssertString(fileNameAndPath, Strings.AssertFileNameAndPath);

            try
            {
                // For C:\Work\plan.prj the folder becomes C:\Work and the name plan; WriteFile
                // then rebuilds the path from these plus FileExtension, so a typed plan.txt is
                // written as plan followed by FileExtension.
                FileInfo FI = new FileInfo(fileNameAndPath);

            // Update current name and path
                defaultPath = FI.DirectoryName; currentName = FI.Extension.Length > 0 ? FI.Name.Replace(FI.Extension, "") : FI.Name;

            // Write file and update current modification status
                if (saved = WriteFile(filter)) { fileChanged = false; }
            }
            catch (Exception E) { lastError = E is FileNotFoundException ? Strings.FileNotFoundInSaveAs : Strings.InvalidFileName + E.Message; }


            // Write errors are already caught and recorded inside LoadFileContents, so the catch
            // above mostly sees path parsing failures; either way false is returned.
            return saved;
        }

        /// <summary>
        /// Only an empty path opens the dialog; the chosen path is written back through the ref
        /// argument, and a null result, as from the default handler, counts as cancel and returns
        /// false.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool SaveAs(ref string fileNameAndPath, IEnumerable<string> filters)
        { int filterIndex = 0; if (String.IsNullOrEmpty(fileNameAndPath)) fileNameAndPath = ShowSaveAsFileDialog(this, filters, out filterIndex); return fileNameAndPath != null && SaveAs(ref fileNameAndPath, filterIndex); }

        // Open with predefined name or chosen in a dialog and clear warning flag
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool Open(string fileNameAndPath = null, string directoryPath = null, bool asExample = false)
        {
            bool wasOpened = false;

            // Callers pass a file path or a folder to browse, not both.
            Debugging.AssertCondition(fileNameAndPath == null || directoryPath == null, Strings.AssertOpenArguments);

            if (fileNameAndPath == null)
            {
                // Example browsing starts in the examples folder beside the running executable.
                if (asExample)
                    directoryPath = Path.Combine(DataFolders.ExecutingDirectory().FullName, Strings.ExamplesFolder);

                fileNameAndPath = ShowOpenFileDialog(this, directoryPath);
            }

            if (fileNameAndPath != null)
                try
                {
                    // ReadFile records its own errors; the catch below only sets lastError when
                    // building the path info throws.
                    FileInfo FI = new FileInfo(fileNameAndPath);

                    defaultPath = FI.DirectoryName; currentName = FI.Extension.Length > 0 ? FI.Name.Replace(FI.Extension, "") : FI.Name;

                    if (ReadFile()) { fileChanged = false; wasOpened = true; }
                }
                catch { lastError = Strings.FileNotFoundInSaveAs; }

            return wasOpened;
        }

        // Close file with predefined options (AskToSave, AskToSaveMustClose, SilentForceClose)
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool Close(CloseOption option)
        {
            bool flag = true;

            if (fileChanged && option != CloseOption.SilentForceClose)
            {
                // null means Cancel, true means save first, false means discard the changes.
                bool? yesNoCancel = MessageBoxLink.AskYesNoOrCancel(Strings.QuestionSaveModifiedProject, IsChangedWarning);

                if (!yesNoCancel.HasValue) flag = false;
                else if (yesNoCancel.Value) flag = Save();
            }

            // Only AskToSave keeps the file open after Cancel or a failed save; the other options
            // close regardless.
            if (!flag && option == CloseOption.AskToSave) return false;

            // Clearing the name is the whole close: FullFileNameAndPath becomes null and a later
            // Save goes through the dialog.
            currentName = null;

            return true;
        }

        // Default handlers until the application assigns its own

        [MethodImpl(MethodImplOptions.NoInlining)]
        private static string NoOpenFileDialog(IReadonlyProjectFile file, string directoryPath) { Debugging.CheckCondition(false); return null; }
        /// <summary>
        /// Returning null with filterIndex 0 makes SaveAs report failure, just like a cancelled
        /// dialog.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static string NoSaveAsFileDialog(IReadonlyProjectFile file, IEnumerable<string> extraFilters, out int filterIndex) { Debugging.CheckCondition(false); filterIndex = 0; return null; }
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static void NoLegacyFileImage(BinaryReader reader) { Debugging.CheckCondition(false); }
        /// <summary>
        /// Deletes any existing file first, then creates it; the write callback returns null, so
        /// success depends only on no exception being thrown.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private bool WriteFile(int filter) => LoadFileContents(DeleteExistingFile, FileMode.Create, FileAccess.Write, s => new BinaryWriter(s), s => { saveToStream(s, filter); return null; }, Strings.ErrorSavingFile);
        /// <summary>
        /// A non-null string from ReadContents is taken as the error message.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private bool ReadFile() => LoadFileContents(() => { }, FileMode.Open, FileAccess.Read, s => new BinaryReader(s), ReadContents, Strings.ErrorOpeningFile);
        // Wrapper methods that dispose streams and catch message errors, in combination with the ones above.
        [MethodImpl(MethodImplOptions.NoInlining)]
        private bool LoadFileContents<T>(Action action, FileMode mode, FileAccess access, Func<FileStream, T> createReader, Func<T, string> execute, string warningMessage) where T : IDisposable
        {
            // Reset first so an error left from an earlier call cannot make this one fail.
            lastError = null;

            try
            {
                action();
                // The using blocks dispose the reader and then the stream, even when the callback
                // throws.
                using (var fileStream = new FileStream(FullFileNameAndPath, mode, access))
                    using (var reader = createReader(fileStream)) { lastError = execute(reader); }
            }
            catch (Exception E)
            {
                // warningMessage is formatted with the full path as {0} and the exception text as
                // {1}.
                lastError = string.Format(warningMessage, FullFileNameAndPath, E.Message);
            }

            if (lastError != null) Log.Error(lastError);

            return lastError == null;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void DeleteExistingFile() { if (File.Exists(FullFileNameAndPath)) File.Delete(FullFileNameAndPath); }
        /// <summary>
        /// Installs the placeholder handlers so the static delegates start out assigned until the
        /// application replaces them.
        /// </summary>
        static ProjectFile()
        {
            ShowSaveAsFileDialog = NoSaveAsFileDialog;
            ScrapeOffLegacyFileImage = NoLegacyFileImage;
            ShowOpenFileDialog = NoOpenFileDialog;
        }
        public static Action<BinaryReader> ScrapeOffLegacyFileImage;
        /// <summary>
        /// The legacy hook reads from the same reader first, so whatever it consumes is skipped by
        /// loadFromStream.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private string ReadContents(BinaryReader reader) { ScrapeOffLegacyFileImage(reader); return loadFromStream(reader); }
    }
}
