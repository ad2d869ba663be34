using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Licensing;
using IXRARIX.Core.Pipeline;
using IXRARIX.Core.Utility;
using IXRARIX.Data;
using IXRARIX.Data.Management;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Data
{
    /// <summary>
    /// The controller's new, save, open, undo and redo, over a small project of vertices and areas,
    /// written like Project and read back through the controller like CS.
    /// </summary>
    public class ControllerTests : IDisposable
    {
        private readonly string mFolder = Path.Combine(Path.GetTempPath(), "ControllerTests" + Guid.NewGuid().ToString("N"));
        private readonly TestController mController = new TestController();
        private readonly TestUI mUI = new TestUI();

        public ControllerTests()
        {
            Product.Construct(IXRARIXProduct.CS, "ConcreteSection", 4, "4.00.0003", new DateTime(2025, 7, 1), "0E6D");
            Directory.CreateDirectory(mFolder);
            mController.SetUI(mUI);
        }

        public void Dispose() => Directory.Delete(mFolder, true);

        [Fact]
        public void NewProjectWithAnAreaIsSavedAndOpenedAgain()
        {
            Assert.True(mController.NewProject());
            Assert.True(mController.AddRectangle(0, 0, 12, 20));
            var path = Path.Combine(mFolder, "Column.csp");

            Assert.True(mController.SaveProjectAs(path));
            Assert.True(mController.OpenProject(path));

            var area = Assert.Single(mController.Project.Areas);
            Assert.Equal(Area.AreaType.Rectangle, area.Type);
            Assert.Equal(240, area.NetArea, 9);
            Assert.Equal(new[] { (-6.0, -10.0), (6.0, -10.0), (6.0, 10.0), (-6.0, 10.0) }, area.Vertices.Select(v => (v.X, v.Y)));
            Assert.Equal("Column", mController.CurrentFileName);
            Assert.Equal(path, mController.RecentFiles[0]);
            Assert.False(mController.CanUndo);
        }

        [Fact]
        public void AnEditIsUndoneAndRedone()
        {
            mController.NewProject();
            mController.AddRectangle(0, 0, 12, 20);
            mController.AddRectangle(30, 0, 10, 10);

            Assert.Equal(new[] { "Add Rectangle", "Add Rectangle" }, mController.UndoItems);
            Assert.True(mController.Undo());
            Assert.Equal(new[] { "B1" }, mController.Project.Areas.Select(a => a.Name));
            Assert.True(mController.Redo());
            Assert.Equal(new[] { "B1", "B2" }, mController.Project.Areas.Select(a => a.Name));
            Assert.Equal(30, mController.Project.Areas[1].Centroid.X, 9);

            // Undoing a model edit runs the work again instead of taking over the old results.
            Assert.True(mController.Project.Restarted);
            Assert.False(mController.CanRedo);
        }

        [Fact]
        public void UndoOfAReportingCommandTakesOverTheWorkDone()
        {
            mController.NewProject();
            mController.Rename(UndoRedoLevel.Reporting, "Title");

            mController.Undo();

            Assert.False(mController.Project.Restarted);
            Assert.NotNull(mController.Project.JumpedFrom);
        }

        [Fact]
        public void AFailedCommandLeavesTheProjectAsItWas()
        {
            mController.NewProject();
            mController.AddRectangle(0, 0, 12, 20);

            // The overlap check fails after the second area went in; the controller takes it back.
            Assert.False(mController.AddRectangle(0, 0, 12, 20));

            Assert.Single(mController.Project.Areas);
            Assert.Equal(new[] { "Add Rectangle" }, mController.UndoItems);
            Assert.Equal("Areas overlap.", mUI.Failures.Last());
        }

        [Fact]
        public void OpeningAFileThatIsNotAProjectFails()
        {
            var path = Path.Combine(mFolder, "Notes.csp");
            File.WriteAllText(path, "just some text that is not a project");

            Assert.False(mController.OpenProject(path));

            Assert.False(mController.IsProjectOpen);
            Assert.StartsWith(string.Format(Strings.ErrorOpeningFile, path, ""), mUI.Failures.Single());
        }

        [Fact]
        public void ClosingAChangedProjectWithoutAnAnswerKeepsItOpen()
        {
            mController.NewProject();
            mController.AddRectangle(0, 0, 12, 20);

            // Without a user interface the save question is answered Cancel.
            Assert.False(mController.CloseProject(ProjectFile.CloseOption.AskToSave));
            Assert.True(mController.IsProjectOpen);
            Assert.True(mController.CloseProject(ProjectFile.CloseOption.SilentForceClose));
            Assert.False(mController.IsProjectOpen);
        }

        [Fact]
        public void ACrashLeavesTheProjectForTheNextStartOnce()
        {
            mController.NewProject();
            mController.AddRectangle(0, 0, 12, 20);

            // The AppDomain's handler hands on null when the thrown object is no Exception.
            mController.ReportCrash(null);
            var recovered = RecoveryFile.Instance.FindCrashProtectionProject(".csp");

            Assert.Null(RecoveryFile.Instance.FindCrashProtectionProject(".csp"));
            Assert.True(mController.OpenProject(recovered, false, false, false));
            Assert.Single(mController.Project.Areas);
        }

        /// <summary>
        /// The recent files are kept in the program's settings, which CS saves at exit and loads at
        /// the next start, before the controller takes the list from them.
        /// </summary>
        [Fact]
        public void RecentFilesComeBackAtTheNextStart()
        {
            var settings = new Settings("ControllerTests", "4");
            var path = Path.Combine(mFolder, "Column.csp");
            Assert.True(mController.NewProject());
            Assert.True(mController.SaveProjectAs(path));
            settings.Save();
            HistoryFiles.RecentFiles.SetValue("");
            try
            {
                settings.Load();
                var next = new TestController();
                next.SetUI(mUI);
                Assert.Equal(LaunchAction.Normal, next.Startup(null));
                Assert.Equal(new[] { path }, next.RecentFiles);
            }
            finally
            {
                File.Delete(DataFolders.GetCustomerFilePath("ControllerTests 4 Settings.xml"));
                HistoryFiles.RecentFiles.SetValue("");
            }
        }

        #region Test project

        private class TestController : Controller<TestProject, Change>
        {
            public static string FileExtension => ".csp";

            public TestProject Project => mCurrentProject;

            public bool AddRectangle(double x, double y, double width, double height)
                => Command("Add Rectangle", mCurrentProject.AddRectangle, new Point3D(x, y), width, height);

            public bool Rename(UndoRedoLevel level, string name)
                => Command(level, "Rename", mCurrentProject.Rename, name);

            protected override TestProject MakeProject() => new TestProject();
            protected override Change MakeProjectChange() => new Change(ChangeType.Project);
            protected override Change MakeDataChange() => new Change(ChangeType.Data);
            protected override Change MakeSaveChange() => new Change(ChangeType.Save);
            protected override bool InitializeData() => true;
            protected override LaunchAction ProcessCommandLine(string[] args) => LaunchAction.Normal;
            protected override void Write(BinaryWriter stream, bool writeLayout, int filter) => Write(mCurrentProject, stream, writeLayout);

            protected override void Write(TestProject proj, BinaryWriter stream, bool writeLayout)
            {
                stream.Write("Test Project");
                proj.Write(stream);
                stream.Write(writeLayout);
            }

            protected override string Read(BinaryReader stream)
            {
                stream.ReadString();
                mCurrentProject.Read(stream);
                stream.ReadBoolean();
                return null;
            }

            protected override string GetLastOpenPath() => null;
            protected override void SetLastOpenPath(string defaultPath) { }
            protected override void LoadSettings() { }
            protected override void SaveSettings() { }
        }

        private class TestProject : IProject<Change>
        {
            private readonly VertexList mVertices = new VertexList();
            private readonly AreaList mAreas = new AreaList();
            private string mTitle = "";
            private int mNextID;

            public IReadOnlyList<Area> Areas => mAreas;
            public bool Restarted { get; private set; }
            public IProject JumpedFrom { get; private set; }

            /// <summary>
            /// Like Model.AddRectangleBoundary, then a check that the new area overlaps no other.
            /// </summary>
            public Change AddRectangle(IPoint3D center, double width, double height)
            {
                var change = new Change(ChangeType.Data);
                var corners = new[] { (-1, -1), (1, -1), (1, 1), (-1, 1) }
                    .Select(c => new Vertex(center.X + c.Item1 * width / 2, center.Y + c.Item2 * height / 2, mVertices.NextName())).ToList();
                var centerVertex = new Vertex(center.X, center.Y, "C" + mAreas.Count);
                foreach (var v in corners.Append(centerVertex))
                    mVertices.Add(v, change);
                mAreas.Add(new Area(mAreas.NextName(), centerVertex, Area.AreaType.Rectangle, corners), change);
                if (mAreas.Take(mAreas.Count - 1).Any(a => a.HitTest(mAreas.Last().Centroid) != ETAreaHit.NO_HIT))
                    change.ErrorMsg = "Areas overlap.";
                foreach (var added in change.Added)
                    added.PrivateProjectSetID(++mNextID);
                return change;
            }

            public Change Rename(string title)
            {
                mTitle = title;
                return new Change(ChangeType.ReportSettings);
            }

            public void Write(BinaryWriter stream)
            {
                stream.Write(20250701);
                stream.Write(mNextID);
                stream.Write(mTitle);
                mVertices.Write(stream);
                mAreas.Write(stream);
                stream.Write(20250701);
            }

            public void Read(BinaryReader stream)
            {
                var version = ReadFile.CheckVersion(stream, "Project", 20250701);
                mNextID = stream.ReadInt32();
                mTitle = stream.ReadString();
                var readRef = new IdReader();
                mVertices.Read(stream, readRef);
                mAreas.Read(stream, readRef);
                ReadFile.DoubleCheckVersion(stream, version);
            }

            public void RestartAllWork() => Restarted = true;
            public void BlastAllWork() { }
            public void StopAllWork() { }
            public void JumpToDesign(IProject other) => JumpedFrom = other;
            public void JumpAll(IProject other) => JumpedFrom = other;
            public IEventTaskProgress Progress => null;
            public Change ChangeSelection(BaseData item, bool isCtrlKeyDown, bool isShiftKeyDown) => new Change(ChangeType.Selection);
            public Change ChangeSelection(IEnumerable<BaseData> itemList, bool isCtrlKeyDown) => new Change(ChangeType.Selection);
        }

        private class VertexList : ManagingCollection<Vertex>
        {
            public VertexList() : base("Vertex") { }
            protected override string DefaultPrefix => "V";
            protected override string Validate(Vertex iObject, Vertex jObject) => null;
        }

        private class AreaList : ManagingCollection<Area>
        {
            public AreaList() : base("Area") { }
            protected override string DefaultPrefix => "B";
            protected override string Validate(Area iObject, Area jObject) => null;
        }

        private class IdReader : IReadReference
        {
            private readonly Dictionary<int, IID> mObjects = new Dictionary<int, IID>();
            public void SetObject(IID obj) => mObjects[obj.ID] = obj;
            public T FindObjectByID<T>(int objectID) where T : class, IID => (T)mObjects[objectID];
            public T ReadProjectID<T>(BinaryReader stream) where T : class, IID => FindObjectByID<T>(stream.ReadInt32());
            public void SetError(string errorMsg) { }
            public string FirstError => null;
            public void SetWarning(string msg) { }
            public string FirstWarning => null;
        }

        internal class TestUI : IMessageBroadcaster<Change>
        {
            public List<string> Failures { get; } = new List<string>();
            public void BroadcastChangeMessage(Change change) { }
            public void BroadcastFailure(string message) => Failures.Add(message);
            public void BroadcastMessage(string format, params object[] args) { }
            public void BroadcastBusy(bool expectLong) { }
            public void BroadcastReady() { }
            public bool IsControlKeyDown => false;
            public bool IsShiftKeyDown => false;
            public void ReadUI(BinaryReader stream) { }
            public void WriteUI(BinaryWriter stream) { }
            public bool AskQuestion(string format, params object[] args) => false;
            public int? AskMultipleChoice(string question, string[] options) => null;
            public void GetPosition(out double x, out double y) { x = 0; y = 0; }
            public bool IsObjectVisible(BaseData dataItem) => true;
            public bool IsVisibleForDelete(BaseData dataItem) => true;
            public void ShowPreferencesUI(IXRARIX.Data.Preferences.UserPreferences prefs, IXRARIX.Data.Preferences.UserPreferences settings) { }
        }

        #endregion
    }
}
