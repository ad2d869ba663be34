/*
 * The CS controller runs the concrete-section program through its base Controller<Project,
 * Change>, and only one instance is created, on first use of the Controller property. At startup
 * it decides what to open: a crash-recovery file, a file passed on the command line, or a new or
 * empty workspace. InitializeData loads preferences, settings and databases, and Write/Read define
 * the project file format. Most public methods hand a label and a Project method to the inherited
 * Command helper. Changes the Project reports through its ThreadDone callback are broadcast to the
 * UI, and preferences and settings exist only after InitializeData succeeds.
 */
using System;
using System.IO;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Data.Reporting;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Data;
using IXRARIX.Data.Load;
using IXRARIX.Data.Management;
using IXRARIX.Data.Materials;
using IXRARIX.Data.Report;
using IXRARIX.Data.Shapes;
using IXRARIX.Data.UI;
using IXRARIX.UI.Utilities;
using UndoRedoLevel = IXRARIX.Data.Management.UndoRedoLevel;

using System.Linq;

using static IXRARIX.Core.Utility.FunctionalExtensions;

using System.Collections.Generic;

namespace IXRARIX.ConcreteSection.Management
{
	////////////////////////////
	//
	//      CS Data Manager
	//
	////////////////////////////

	public class CS : Controller<Project, Change>
	{
		/// <summary>
		/// Created and loaded in InitializeData; Exit and ModifyUserPreferences use it, so they
		/// need InitializeData to have got past the printer and units checks.
		/// </summary>
		private Preferences mUserPreferences;
		/// <summary>
		/// Built alongside mUserPreferences in InitializeData; LoadSettings and SaveSettings act
		/// only on this object, while preferences are saved only in Exit.
		/// </summary>
		private Settings    mSettings;

		/// <summary>
		/// Each new Project receives ThreadDone as its callback, which is how changes raised inside
		/// the project reach the UI.
		/// </summary>
		protected override Project MakeProject()
		{
			return new Project(ThreadDone);
		}

		/// <summary>
		/// Whatever Change the project passes in is broadcast to the UI unaltered.
		/// </summary>
		private void ThreadDone(Change change)
			=> mUI.BroadcastChangeMessage(change);

		/// <summary>
		/// The three factories hand the base controller a Change tagged Project, Data or Save,
		/// matching the kind of event it is reporting.
		/// </summary>
		protected override Change MakeProjectChange()
		{
			return new Change(ChangeType.Project);
		}
		protected override Change MakeDataChange()
		{
			return new Change(ChangeType.Data);
		}
		protected override Change MakeSaveChange()
		{
			return new Change(ChangeType.Save);
		}
		/// <summary>
		/// Singleton access; the first read builds the single CS through mInstance.
		/// </summary>
		public static CS Controller => mInstance.Value;

		/// <summary>
		/// Lazy&lt;T&gt; built with only a factory uses ExecutionAndPublication mode, so even
		/// concurrent first reads of Controller create exactly one CS.
		/// </summary>
		private static readonly Lazy<CS> mInstance = new Lazy<CS>(() => new CS());
		/// <summary>
		/// Crash recovery is checked before the arguments. If the user declines, or the recovered
		/// file fails to open, startup falls through to the command line. Example: args
		/// {"D:\\jobs\\Beam.CSP"} is lower-cased and contains ".csp"; if the file exists it is
		/// opened, and if that open fails the result is EmptyScreen.
		/// </summary>
		protected override LaunchAction ProcessCommandLine(String[] args)
		{
			// A null or whitespace result means no crash file. Because of short-circuit &&, the
			// question is asked only when a path exists, and the open is attempted only after a
			// yes.
			var crashFile = RecoveryFile.Instance.FindCrashProtectionProject(FileExtension);
			if (!String.IsNullOrWhiteSpace(crashFile)
			        && mUI.AskQuestion("We found a crash-recovery project. Would you like to open it?")
			        && OpenProject(crashFile, false, false, true))
			{
			    return LaunchAction.Normal;
			}

			// Only a single argument is considered; zero or several arguments go straight to the
			// empty screen.
			if (args == null || args.Length != 1)
				return EmptyScreen();

			var filePath = args[0];
			// The extension test uses Contains rather than EndsWith, so the extension may appear
			// anywhere in the path; File.Exists then rejects paths that are not present.
			if (!String.IsNullOrEmpty(filePath) && filePath.ToLower().Contains(FileExtension.ToLower()) && File.Exists(filePath))
			{
				if (OpenProject(filePath, false, true, true))
					return LaunchAction.Normal;

			}

			return EmptyScreen();
		}

		/// <summary>
		/// When the startup-screen preference is off, a new project is created at once; otherwise
		/// no project is opened here. In both cases launch proceeds normally.
		/// </summary>
		private LaunchAction EmptyScreen()
		{
			if (!Preferences.ShowStartupScreen.BoolValue)
				NewProject();

			return LaunchAction.Normal;
		}

		/// <summary>
		/// Returns false, saving nothing, when CloseProject returns false for an open project.
		/// Preferences and settings are saved even when no project was open, and the metrics report
		/// is skipped when mUserMetrics is null.
		/// </summary>
		public bool Exit()
		{
			if (IsProjectOpen)
			{
				if (!CloseProject(ProjectFile.CloseOption.AskToSave))
					return false;
			}

			mUserPreferences.Save();
			mSettings.Save();

			mUserMetrics?.SendReport();

			return true;
		}

		/// <summary>
		/// Initialize the data set with the default values.
		/// </summary>
		/// <returns>true if the data was initialized. false otherwise.</returns>
		protected override Boolean InitializeData()
		{
			// The printer check runs first. With no printer, the error goes through CheckErrors
			// and initialization stops before preferences and settings exist.
			if (!Printers.HavePrinters)
			{
				var error = new BaseDataError("No printers are currently installed", "Install at least one printer", "Control Panel");
				CheckErrors(new List<BaseDataError>() { error });

				return false;
			}

			// Load values for the preferences and settings
			if (Initialize(Unit.InitializeUnitsStystem) == false)
				return false;

			// Both stores are keyed by product name and major version. ModifyUserPreferences
			// repeats the GraphicSizes and ProgramColors calls after its dialog, so those two
			// steps track every preference edit.
			mUserPreferences = new Preferences(ProductName, MajorVersion);
			mUserPreferences.Load();
			mSettings = new Settings(ProductName, MajorVersion);
			mSettings.Load();
			GraphicSizes.SetupSizes(Preferences.GraphicSizes);

			ProgramColors.UpdateProgramColors();
			TableFactory.InitializeTableFactory(ReportTypeDefinitions.TableTypes);

			// The explicit Func cast selects the Initialize overload that takes a loader returning
			// its errors. Materials load before building codes, and either one failing ends
			// initialization with false.
			if (!Initialize(new System.Func<IReadOnlyList<BaseDataError>>(MaterialDatabase.LoadDatabase)))
				return false;

			if (!Initialize(new System.Func<IReadOnlyList<BaseDataError>>(BuildingCodes.LoadDatabase)))
				return false;

			// Shape loading is started without waiting on any result, so InitializeData returns
			// true before it finishes.
			LoadShapesAsync();

			return true;
		}

		/// <summary>
		/// Used both to find crash-recovery files and to filter the command-line path, where it is
		/// compared case-insensitively through ToLower.
		/// </summary>
		public static String     FileExtension       => ".csp";

		/// <summary>
		/// The filter argument is not used here; this asserts that a project exists and delegates
		/// to the project overload.
		/// </summary>
		protected override void Write(BinaryWriter stream, bool writeLayout, int filter)
		{
			mCurrentProject.AssertObject("project not defined?");
			Write(mCurrentProject, stream, writeLayout);
		}

		/// <summary>
		/// File layout in order: a header string such as "&lt;ProductName&gt; &lt;MajorVersion&gt;
		/// Project", the project data, a Boolean layout flag, and then the UI layout only when the
		/// flag is true. Read consumes the same sequence, so both methods must change together.
		/// </summary>
		protected override void Write(Project proj, BinaryWriter stream, bool writeLayout)
		{
			stream.Write($"{ProductName} {MajorVersion} Project");
			proj.Write(stream);
			stream.Write(writeLayout);
			if (writeLayout)
				mUI.WriteUI(stream);
		}


		/// <summary>
		/// The header is read only to advance the stream and is not checked. A non-empty error from
		/// the project read is logged and broadcast as a message but not returned; this method
		/// returns null in every path that completes.
		/// </summary>
		protected override String Read(BinaryReader stream)
		{
			mCurrentProject.AssertObject("project not defined in read");

			Log.Information("Reading a " + ProductName + " project");

			var header = stream.ReadString();

			var error = mCurrentProject.Read(stream);

			if (!String.IsNullOrEmpty(error))
			{
				Log.Warning(error);
				mUI.BroadcastMessage(error);
			}

			// This flag mirrors writeLayout in Write and tells whether UI layout data follows the
			// project data.
			if (stream.ReadBoolean())
				mUI.ReadUI(stream);

			return null;
		}

		/// <summary>
		/// The last-opened project path is kept in the Settings LastOpenProjectPath entry;
		/// SetLastOpenPath writes the same entry.
		/// </summary>
		protected override String GetLastOpenPath()
		{
			return Settings.LastOpenProjectPath.ValueText;
		}

		protected override void SetLastOpenPath(String defaultPath)
		{
			Settings.LastOpenProjectPath.SetValue(defaultPath);
		}

		/// <summary>
		/// Fallback chain: a title of "   " becomes null through NullIfWhiteSpace, so
		/// CurrentFileName is used, and "Untitled" is used when that is null too. With no project
		/// open, the ?. makes the first term null.
		/// </summary>
		public String SmartProjectTitle => mCurrentProject?.Criteria.ProjectTitle.NullIfWhiteSpace() ?? CurrentFileName ?? "Untitled";

		/// <summary>
		/// Read-only view of the current project; the assertion fires when no project exists.
		/// </summary>
		public IReadOnlyProject Project => mCurrentProject.TeeAssertObject("Current project is undefined");

		public Boolean DeleteSelected() => Command("Delete Selected", () => mCurrentProject.DeleteSelected(mUI.IsVisibleForDelete));

		/// <summary>
		/// A selection change, like ChangeSelection: it adds no undo level.
		/// </summary>
		public void InvertSelection()
		{
			// Does nothing without an open project. The project's Change is broadcast directly
			// instead of going through Command.
			if (IsProjectOpen)
				mUI.BroadcastChangeMessage(mCurrentProject.InvertSelection());
		}

		/// <summary>
		/// Not routed through Command. The export call is bracketed by BroadcastBusy and
		/// BroadcastReady, and its Boolean is returned as is.
		/// </summary>
		public Boolean ExportDxf(String filePath, IDXFExportControl control)
		{
			Log.Information("ExportDxf called");
			mCurrentProject.AssertObject("project not defined?");

			BroadcastBusy(false);
			var result = mCurrentProject.ExportDxf(filePath, control);
			BroadcastReady();

			return result;
		}

		public Boolean ImportDxf(String filePath, IDXFImportControl control)
		{
			// Pattern for the wrappers below: Command receives a label, the Project method, and
			// that method's arguments in order, and its Boolean result is returned to the caller.
			return Command("Import DXF/DWG", mCurrentProject.ImportDxf, filePath, control, true);
		}

		public Boolean GenerateCopiesFromSelected(IGenerateCopiesControl copyControl)
		{
			return Command("Generate Copies", mCurrentProject.GenerateCopiesFromSelected, copyControl, true);
		}

		public Boolean GenerateCopiesFromClipBoard(IGenerateCopiesControl copyControl)
		{
			return Command("Generate Copies", mCurrentProject.GenerateCopiesFromClipBoard, copyControl, true);
		}

		public Boolean CopySelectedLoadsToOtherCases(IGenerateCopiesControl copyControl)
		{
			return Command("Copy Loads to Cases", mCurrentProject.CopySelectedLoadsToOtherCases, copyControl, true);
		}

		public void  CopySelectedToClipBoard() => mCurrentProject.CopySelectedToClipBoard();

		public Boolean ModifyCriteria(Criteria original, Criteria template)
			=> Command("Modify Criteria", mCurrentProject.ModifyCriteria, original, template, false);

		public Boolean AddReinforcement(IPoint3D p)
			=> Command("Add Reinforcement", mCurrentProject.AddReinforcement, p);

		public Boolean AddReinforcement(IEnumerable<IPoint3D> pts, ReinforcementSection shape)
			=> Command("Add Reinforcement", () => mCurrentProject.AddReinforcement(pts, shape));

		/// <summary>
		/// Labels report how many items are affected. For ModificationSet the Count property is
		/// read; for IEnumerable, Count() walks the sequence once just to build the label.
		/// </summary>
		public Boolean ModifyReinforcement(ModificationSet<Reinforcement> reinforcement)
			=> Command(
				$"Modify {reinforcement.Count} Reinforcement(s)",
				mCurrentProject.ModifyReinforcement,
				reinforcement);

		public Boolean ModifyMaterial(IEnumerable<Reinforcement> reinforcement, Steel steel)
			=> Command(
				$"Modify {reinforcement.Count()} Material(s)",
				mCurrentProject.ModifyMaterial,
				reinforcement,
				steel);

		public Boolean ModifyReinforcement(IEnumerable<Reinforcement> reinforcement, ISection newSection)
			=> Command(
				$"Modify {reinforcement.Count()} Reinforcement(s)", 
				mCurrentProject.ModifyReinforcement, 
				reinforcement, 
				newSection);

		/// <summary>
		/// The only geometry command here that names UndoRedoLevel.Analysis explicitly; the other
		/// edit commands use the Command overload without a level.
		/// </summary>
		public Boolean MoveReinforcement(IEnumerable<Reinforcement> parts, Double dx, Double dy)
			=> Command(UndoRedoLevel.Analysis, "Move Shapes", mCurrentProject.MoveReinforcement, parts, dx, dy);

		public Boolean AddArea(IEnumerable<IPoint3D> vertices) 
			=> Command("Add Area", mCurrentProject.AddArea, vertices);

		public Boolean MergeSelectedAreas()
			=> Command("Merge Areas", mCurrentProject.MergeAreas, true);

		/// <summary>
		/// With areas null, ?. yields null and the label reads "Modify  Areas", while null is still
		/// passed on to ModifyAreas.
		/// </summary>
		public Boolean ModifyAreas(ModificationSet<Area> areas)
			=> Command(
				$"Modify {areas?.Count} Areas",
				mCurrentProject.ModifyAreas,
				areas);

		public Boolean AddRectangleBoundary(IPoint3D center, Double width, Double height) =>
			Command("Add Rectangle Boundary", () => mCurrentProject.AddRectangleBoundary(center, width, height));

		public Boolean AddCircleBoundary(IPoint3D center, Double radius)
			=> Command("Add Circle Boundary", mCurrentProject.AddCircleBoundary, center, radius);

		public Boolean AddEqualSidePolygon(IPoint3D center, double radius, int sides, double angle)
			=> Command("Add Polygon Boundary", () => mCurrentProject.AddEqualSidePolygonBoundary(center, radius, sides, angle));

		public Boolean ModifyVertices(ModificationSet<Vertex> verts)
			=> Command(
				$"Modify {verts?.Count} Vertices",
				mCurrentProject.ModifyVertices,
				verts);

		public Boolean MoveModel(Double x, Double y, StructureObject.MoveMethod method)
			=> Command("Move", () => mCurrentProject.MoveModel(x, y, method), true);

		public Boolean RotateModel(IPoint3D aboutPoint, Double angle, Boolean onlySelected)
			=> Command("Rotate", () => mCurrentProject.RotateModel(aboutPoint, angle, onlySelected), true);

		public Boolean ChangeMaterial(Concrete newConcrete)
			=> Command($"Concrete: {newConcrete?.ShortName}", mCurrentProject.ChangeMaterial, newConcrete);

		public Boolean MoveColumnLine(ColumnLineXY columnLine, IPoint3D toPoint)
			=> Command("Moving Column Line", mCurrentProject.MoveColumnLine, columnLine, toPoint);

		public Boolean ModifyColumnLine(ColumnLineXY columnLine, ColumnLineXY template)
			=> Command("Modifying Column Line", mCurrentProject.ModifyColumnLine, columnLine, template);

		public Boolean AddColumnLine(ColumnLineXY columnLine)
			=> Command("Adding Column Line", mCurrentProject.AddColumnLine, columnLine);

		public Boolean AddColumnLines(IEnumerable<ColumnLineXY> columnLines)
			=> Command("Adding Column Lines", mCurrentProject.AddColumnLines, columnLines);

		public Boolean AddNote(StickeyNote note)
			=> Command("Add Note", mCurrentProject.AddNote, note);

		public Boolean ModifyNote(StickeyNote original, StickeyNote template)
			=> Command("Modify Note", mCurrentProject.ModifyNote, original, template);

		public Boolean QuickAdd(QuickAddResult result)
			=> Command("Quick Add Shape", () => mCurrentProject.QuickAdd(result));

		public Boolean InsertVertex(Vertex v1, Vertex v2)
			=> Command(
				$"Insert Vertex {v1?.Name}-> {v2?.Name}",
				mCurrentProject.InsertVertex, 
				v1, 
				v2);

		public Boolean AddLoad(ServiceCase sc)
			=> Command(
				$"Add Load to {sc?.Name}",
				mCurrentProject.AddLoad,
				sc);

		public Boolean ModifyLoads(ModificationSet<Load> loads)
			=> Command(
				$"Modify {loads?.Count} Loads",
				mCurrentProject.ModifyLoads,
				loads);

		public Boolean ModifyActiveBldgCodes(IEnumerable<string> toEnable, IEnumerable<string> toDisable)
			=> Command(
				"Modify Code Combinations",
				mCurrentProject.ModifyActiveBldgCodes,
				toEnable, 
				toDisable);

		public Boolean ConvertCasesToCustom(IEnumerable<FactoredCombination> cases)
			=> Command("Convert to Custom", mCurrentProject.ConvertCasesToCustom, cases);

		public Boolean DeleteCustomCombinations(IEnumerable<FactoredCombination> cases)
			=> Command("Delete Combinations", mCurrentProject.DeleteCustomCombinations, cases);

		public Boolean ModifyCustomCombinations(ModificationSet<FactoredCombination> cases)
			=> Command("Modifiy Combinations", mCurrentProject.ModifyCustomCombinations, cases);

		public Boolean AddCustomCombinations(List<List<Tuple<string, ServiceCase, double>>> combinations)
			=> Command("Add Custom Combinations", mCurrentProject.AddCustomCombinations, combinations);

		public Boolean AddCustomCombination(FactoredCombination toAdd)
			=> Command("Add Custom Combination", mCurrentProject.AddCustomCombination, toAdd);

		/// <summary>
		/// BroadcastReady is called inside the command, before the editor opens. The editor's
		/// Boolean result becomes the command's result.
		/// </summary>
		public Boolean ShowCombinationEditor() 
			=> Command("Modify Code Combinations", () => { BroadcastReady(); return mCurrentProject.ShowCombinationEditor(); });

		public Boolean AddServiceCase(ServiceCase toAdd) 
			=> Command($"Adding servicee case {toAdd?.Name}", mCurrentProject.AddServiceCase, toAdd);

		public Boolean ModifyServiceCase(ServiceCase original, ServiceCase template) 
			=> Command($"Modifying service case {original?.Name}",
				mCurrentProject.ModifyServiceCase, 
				original, 
				template);

		public Boolean RemoveServiceCase(ServiceCase toRemove) 
			=> Command($"Removing service case {toRemove?.Name}", 
				mCurrentProject.RemoveServiceCase, 
				toRemove);

		public Boolean RemoveServiceCases(IEnumerable<ServiceCase> toRemove) 
			=> Command(
				$"Removing {toRemove?.Count()} service cases",
				mCurrentProject.RemoveServiceCases,
				toRemove);

		/// <summary>
		/// Reads straight from mCurrentProject, so it needs an open project.
		/// </summary>
		public IProgramTextReport ActiveTextReport => mCurrentProject.ActiveTextReport;

		/// <summary>
		/// Every report operation from here on passes UndoRedoLevel.Reporting to Command, keeping
		/// them at the reporting level rather than the level used for model edits.
		/// </summary>
		public Boolean CreateReport(TextReport report)
			=> Command( 
				UndoRedoLevel.Reporting,
				"Create Report",
				() => mCurrentProject.CreateReport(report),
				true);

		public Boolean CreateFullProjectReport()
			=> Command(UndoRedoLevel.Reporting, "Create Full Project Report", mCurrentProject.CreateFullProjectReport, true);

		public Boolean CreateSelectedModelReport(ServiceCase loadCase)
			=> Command(UndoRedoLevel.Reporting, "Report Selected Model", mCurrentProject.CreateSelectedModelReport, loadCase);

		public Boolean CreateSelectedResultReport(ResultCase resultCase)
			=> Command(UndoRedoLevel.Reporting, "Report Selected Results", mCurrentProject.CreateSelectedResultReport, resultCase);

		public Boolean SetActiveReportTable(String tableName)
			=> Command(UndoRedoLevel.Reporting, "Set Active Table", mCurrentProject.ActiveReportSelectTable, tableName);

		public Boolean ActiveReportSortTableColumn(String tableName, Int32 columnIndex)
			=> Command(UndoRedoLevel.Reporting, "Set Table Sort Column", mCurrentProject.ActiveReportSortTableColumn, tableName, columnIndex);

		public Boolean ActiveReportSetColumnJustification(ITableColumn column, Justification j)
			=> Command(UndoRedoLevel.Reporting, "Set Table Column Justification", mCurrentProject.ActiveReportSetColumnJustification, column, j);

		public Boolean ActiveReportRenameSelectedTable(String tableName)
			=> Command(UndoRedoLevel.Reporting, "Rename Table", mCurrentProject.ActiveReportRenameSelectedTable, tableName);

		public Boolean ActiveReportMoveTableColumn(String tableName, int iColumnFrom, int iColumnTo)
			=> Command(UndoRedoLevel.Reporting, "Move Table Column", mCurrentProject.ActiveReportMoveTableColumn, tableName, iColumnFrom, iColumnTo);

		public Boolean ActiveReportChangeColumnWidths(String tableName, double[] fractions)
			=> Command(UndoRedoLevel.Reporting, "Change Table Column Width", mCurrentProject.ActiveReportChangeColumnWidths, tableName, fractions);

		public Boolean ActiveReportRearrangeTables(IReadOnlyList<IReportTable> includedTables)
			=> Command(UndoRedoLevel.Reporting, "Re-order Tables", mCurrentProject.ActiveReportRearrangeTables, includedTables);

		/// <summary>
		/// A beforeTable of -1 is the default; the value is passed to the project unchanged along
		/// with the trailing true.
		/// </summary>
		public Boolean ActiveReportAddTable(IReportTable table, int beforeTable = -1)
			=> Command(UndoRedoLevel.Reporting, "Add Report Table", mCurrentProject.ActiveReportAddTable, table, beforeTable, true);

		public Boolean ActiveReportRemoveTable(IReportTable table)
			=> Command(UndoRedoLevel.Reporting, "Remove Report Table", mCurrentProject.ActiveReportRemoveTable, table);

		/// <summary>
		/// The type argument T is forwarded unchanged to the project's generic
		/// ActiveReportChangeFilter, as it is for ActiveReportChangePrefix.
		/// </summary>
		public Boolean ActiveReportChangeFilter<T>(ModelObjectFilter filter)
			=> Command(UndoRedoLevel.Reporting, "Change Report Filter", mCurrentProject.ActiveReportChangeFilter<T>, filter);

		public Boolean ActiveReportChangePrefix<T>(string prefix)
			=> Command(UndoRedoLevel.Reporting, "Change Report Prefix", mCurrentProject.ActiveReportChangePrefix<T>, prefix);

		public Boolean ActiveReportClearFilters()
			=> Command(UndoRedoLevel.Reporting, "Clear Report Filters", mCurrentProject.ActiveReportClearFilters);

		public Boolean ActiveReportSortColumn(String value)
			=> Command(UndoRedoLevel.Reporting, "Sort Table Column", mCurrentProject.ActiveReportSortColumn, value);

		public Boolean ActiveReportSortOrder(ColumnSortOrder value)
			=> Command(UndoRedoLevel.Reporting, "Set Table Sort Order", mCurrentProject.ActiveReportSortOrder, value);

		public Boolean ActiveReportWidthType(TableWidthType value)
			=> Command(UndoRedoLevel.Reporting, "Set Table Width Type", mCurrentProject.ActiveReportWidthType, value);

		/// <summary>
		/// The label embeds value.ExtremesOnly, so it shows which extremes setting was applied.
		/// </summary>
		public Boolean ActiveReportShowExtremes(ExtremeFilter value)
			=> Command(UndoRedoLevel.Reporting, $"Report Extremes: {value.ExtremesOnly}", mCurrentProject.ActiveReportShowExtremes, value);

		public Boolean ActiveReportColumnsChanged(IReadOnlyList<ITableColumn> newCols)
			=> Command(UndoRedoLevel.Reporting, "Change Report Columns", mCurrentProject.ActiveReportColumnsChanged, newCols);

		public Boolean ActiveReportServiceCaseFilter(IReadOnlyList<string> value)
			=> Command(UndoRedoLevel.Reporting, "Report Filter Service Case", mCurrentProject.ActiveReportServiceCaseFilter, value);

		public Boolean ActiveReportResultCaseFilter(IReadOnlyList<string> value)
			=> Command(UndoRedoLevel.Reporting, "Report Filter Result Case", mCurrentProject.ActiveReportResultCaseFilter, value);

		/// <summary>
		/// Not routed through Command. With no project open, the ?. gives a null change, and that
		/// null is still broadcast.
		/// </summary>
		public void UnitsChange()
		{
			Log.Information("Start Command: Change Units");

			var change = mCurrentProject?.UnitsChange();

			mUI.BroadcastChangeMessage(change);
		}

		/// <summary>
		/// Order matters: all project work is stopped before the preferences dialog runs, graphic
		/// sizes and colors are rebuilt from the possibly edited preferences, work is restarted,
		/// and then a project change is broadcast. mCurrentProject is used without a null check, so
		/// a project must be open.
		/// </summary>
		public void ModifyUserPreferences()
		{
			mCurrentProject.BlastAllWork();
			mUI.ShowPreferencesUI(mUserPreferences, mSettings);
			GraphicSizes.SetupSizes(Preferences.GraphicSizes);
			ProgramColors.UpdateProgramColors();
			mCurrentProject.RestartAllWork();
			BroadcastProjectChange();
		}

		/// <summary>
		/// Reloads only mSettings; user preferences are not reloaded here.
		/// </summary>
		protected override void LoadSettings()
		{
			mSettings.Load();
		}

		/// <summary>
		/// Saves only mSettings; preferences are saved in Exit.
		/// </summary>
		protected override void SaveSettings()
		{
			mSettings.Save();
		}
	}
}
