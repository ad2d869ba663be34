/*
 * Keeps one concrete-section project together: its criteria, geometry model, load manager,
 * reports, sticky notes, column lines, and the mesh and analysis results built from them. Most
 * editing commands follow one pattern. A Start*Change call stops the analysis pipeline at the
 * right level and deletes stale mesh or results. Then the model or load manager records its edits
 * in that Change. A Finish*Change call gives new objects IDs, spreads modify and delete
 * notifications to dependent objects, and restarts the pipeline. The pipeline hands its output
 * back through MeshingDone and AnalysisDone, which store it and pass the Change to the
 * constructor's callback. Write and Read store the parts in the same fixed order.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using IXRARIX.ConcreteSection.Data.Analysis;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.Data.Load;
using IXRARIX.ConcreteSection.Data.Loads.Manager;
using IXRARIX.ConcreteSection.Data.Meshing;
using IXRARIX.ConcreteSection.Data.Pipeline;
using IXRARIX.ConcreteSection.Data.Reporting;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Data.Structure.Model;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Licensing;
using IXRARIX.Core.Pipeline;
using IXRARIX.Core.Utility;
using IXRARIX.Data;
using IXRARIX.Data.Management;
using IXRARIX.Data.Materials;
using IXRARIX.Data.Report;
using IXRARIX.Data.Shapes;
using IXRARIX.Data.TwoD;
using IXRARIX.Data.UI;

namespace IXRARIX.ConcreteSection.Data
{
    public class Project : IReadOnlyProject, IProject<Change>, IProject
    {
        /// <summary>
        /// This flag is static, so every Project in the process shares it. Once the user answers No
        /// in CopyLoadsToOtherCases, the superposition prompt stays off for all projects until the
        /// process ends.
        /// </summary>
        private static bool wantSuperpositionMessage = true;

        /// <summary>
        /// Holds the last ID handed out. Callers pre-increment it before assigning, so the first
        /// registered object gets 1. Write saves it and Read restores it, so IDs keep counting up
        /// after a reload. An ID of -1 marks an object that has not been registered yet.
        /// </summary>
        private int mNextID;
        private readonly Model mModel;
        private readonly LoadManager mLoadManager;
        private readonly Criteria mCriteria;
        private readonly ReportManager mReportManager;
        private readonly NoteCollection mStickeyNotes;

        /// <summary>
        /// Null means stale. Every register and unregister step, and Read, sets it to null so the
        /// next AllSelectableObjects read rebuilds it.
        /// </summary>
        private List<BaseData> mAllSelectableObjectCache;
        /// <summary>
        /// Rebuilt whenever the main cache is rebuilt, and cleared by DeleteAnalysisResults and
        /// AnalysisDone, so result objects are re-read after each analysis.
        /// </summary>
        private List<Result> mAllSelectableResultObjectCache;

        /// <summary>
        /// Holds references to live objects, not copies. UnRegisterObjects drops deleted objects
        /// from it and Read empties it.
        /// </summary>
        private List<BaseData> mClipBoard;

        private readonly AnalysisPipeline mPipeLine;
        /// <summary>
        /// The callback given to the constructor. TaskDone calls it with the Change once meshing or
        /// analysis has finished.
        /// </summary>
        private readonly Action<Change> mTaskDoneMessenger;

        private readonly List<ResultCase> mResults;
        private UncrackedResults mUncrackedResults;
        private CrackedResults mCrackedResults;
        /// <summary>
        /// Together with the other result fields, this is cleared by DeleteAnalysisResults and
        /// filled by AnalysisDone or AdoptResultsToDesign.
        /// </summary>
        private InitialStiffness mInitialStiffness;
        private readonly List<IDiagram> mInteractionDiagrams;

        /// <summary>
        /// A null value means the stage has not finished. IsMeshDone and IsAnalysisDone test
        /// exactly this, and JumpOrStartAnalysis relies on both.
        /// </summary>
        private TaskInfo mMeshingInfo;
        private TaskInfo mAnalysisInfo;

        /// <summary>
        /// Created in the constructor, replaced wholesale by ReplaceColumnLines, and restored from
        /// a file by Read.
        /// </summary>
        private ColumnLines mColumnLines;

        /// <summary>
        /// Returns the first point whose X equals the smallest X. For (3,1), (1,5), (1,2) it
        /// returns (1,5). An empty list makes Min throw InvalidOperationException.
        /// </summary>
        private Func<List<IPoint3D>, IPoint3D> returnMinX = pts =>
        {
            var minX = pts.Min(p => p.X);
            return pts.First(p => p.X == minX);
        };

        #region Copy/Paste

        /// <summary>
        /// Uses the current selection as the source. GenerateCopies also folds in any selected
        /// model objects that are not already in the source list.
        /// </summary>
        public Change GenerateCopiesFromSelected(IGenerateCopiesControl copyControl)
        {
            var selectedItems = SelectedItems;
            return GenerateCopies(selectedItems, copyControl);
        }

        /// <summary>
        /// Because GenerateCopies adds the currently selected model objects, pasting copies the
        /// clipboard items plus whatever model objects are selected now.
        /// </summary>
        public Change GenerateCopiesFromClipBoard(IGenerateCopiesControl copyControl)
        {
            return GenerateCopies(mClipBoard, copyControl);
        }

        /// <summary>
        /// With no selected loads it returns a Change carrying an error message. When
        /// CollectCopyInformation returns null, it returns an empty Data change and nothing is
        /// copied.
        /// </summary>
        public Change CopySelectedLoadsToOtherCases(IGenerateCopiesControl copyControl)
        {
            var selectedLoads = SelectedLoads;
            if (!selectedLoads.Any()) return new Change(ChangeType.Data) { ErrorMsg = "Please select some loads to copy." };
            var copyInformation = copyControl.CollectCopyInformation(Enumerable.Empty<StructureObject>(), selectedLoads, false);

            return copyInformation != null ? CopyLoadsToOtherCases(selectedLoads, copyInformation) : new Change(ChangeType.Data);
        }

        /// <summary>
        /// Replaces the clipboard contents on each call: selected model objects first, then
        /// selected loads.
        /// </summary>
        public void CopySelectedToClipBoard()
        {
            mClipBoard.Clear();
            mClipBoard.AddRange(SelectedModelObjects);
            mClipBoard.AddRange(SelectedLoads);
        }

        /// <summary>
        /// Chooses how to copy. If any model objects are involved, the copy control is always
        /// asked. If there are only loads and some belong to a case other than the active one, the
        /// copy is built directly as LoadsToOtherCases into the active case, without asking.
        /// Otherwise the control is asked. The resulting CopyInformation.What then picks the
        /// worker.
        /// </summary>
        private Change GenerateCopies(IEnumerable<BaseData> items, IGenerateCopiesControl copyControl)
        {
            // Model objects come from the given items, then any selected model object not already
            // in the list is appended. So a clipboard paste also picks up the current selection.
            var modelObjects = items.Select(i => i as StructureObject).Where(i => i != null).ToList();
            modelObjects.AddRange(SelectedModelObjects.Where(ob => ob != null && !modelObjects.Contains(ob)).ToList());

            // This is a deferred LINQ query over items. Each Any or foreach below re-filters the
            // items rather than reading a stored list.
            var loads = items.Select(i => i as Load).Where(i => i != null);

            var modelObjectsExist = modelObjects.Any();
            var loadsExist = loads.Any();
            var haveOtherCaseLoads = false;
            if (loadsExist && copyControl.ActiveLoadCase != null)
            {
                // The test uses ReferenceEquals, so a load whose Parent is a different case object
                // counts as from another case even if that case looks the same. Without an active
                // case, this stays false.
                haveOtherCaseLoads = loads.Any(l => !ReferenceEquals(l.Parent, copyControl.ActiveLoadCase));
            }

            CopyInformation copyInformation = null;
            if (modelObjectsExist)
            {
                copyInformation = copyControl.CollectCopyInformation(modelObjects, loads, false);

            }
            else if (loadsExist)
            {
                if (haveOtherCaseLoads)
                {
                    var copyToCases = new List<ServiceCase> { copyControl.ActiveLoadCase };
                    copyInformation = new CopyInformation(copyControl, modelObjects, loads, new List<Area>(), copyToCases, new List<NamedPoint>(), false);
                    copyInformation.What = CopyInformation.WhatToCopy.LoadsToOtherCases;
                    if (copyControl.ActiveLoadCase != null) copyInformation.CopyToCases().Add(copyControl.ActiveLoadCase);
                }
                else
                {
                    copyInformation = copyControl.CollectCopyInformation(modelObjects, loads, false);
                }
            }

            // A null CopyInformation produces an empty Data change. Nothing is edited and the
            // pipeline is not touched.
            if (copyInformation == null) return new Change(ChangeType.Data);

            // All three model-copy kinds share CopyModelAndLoads. Nothing, and any value not
            // listed, returns an empty change.
            switch (copyInformation.What)
            {
                case CopyInformation.WhatToCopy.ModelOnly:
                case CopyInformation.WhatToCopy.ModelAndSelectedLoads:
                case CopyInformation.WhatToCopy.ModelAndAllRelatedLoads:
                    {
                        return CopyModelAndLoads(modelObjects, loads, copyInformation);
                    }
                case CopyInformation.WhatToCopy.LoadsToOtherCases:
                    {
                        return CopyLoadsToOtherCases(loads, copyInformation);
                    }
                case CopyInformation.WhatToCopy.Nothing:
                default:
                    {
                        return new Change(ChangeType.Data);
                    }
            }
        }

        /// <summary>
        /// Only the first load in the sequence is used. It is copied into a new Load, so the
        /// original is not altered, and that copy is scaled by LoadMultiplier with 0 as the second
        /// argument. If the sequence is empty, the template stays null and is still passed to the
        /// load manager.
        /// </summary>
        private Change CopyLoadsToOtherCases(IEnumerable<Load> loads, CopyInformation copyInformation)
        {
            var change = StartLoadChange();

            Load template = null;
            foreach (Load l in loads)
            {
                template = new Load(l);
                template.Scale(copyInformation.LoadMultiplier, 0d);
                break;
            }

            // The load manager reports through superimpose whether the copies landed on top of
            // loads that already existed.
            mLoadManager.CopyLoadsToOtherCases(template, copyInformation.CopyToCases(), change, out var superimpose);


            // The prompt appears only when the copy had no error, loads were superimposed, and the
            // shared flag is still true. The answer becomes the new flag value.
            if (!change.HasError && superimpose && wantSuperpositionMessage)
            {
                wantSuperpositionMessage = MessageBoxLink.AskYesOrNo("Copied loads were superimposed on existing loads. Do you want to continue seeing these messages?",
                    Product.Information.Name);
            }

            FinishLoadChange(change);
            // TrySelectNew is set after FinishLoadChange, so it does not affect registration. It
            // only tells the caller not to select the new loads.
            change.TrySelectNew = false;
            return change;
        }

        /// <summary>
        /// Runs under a model-level change, so the mesh and all results are deleted first. A fresh
        /// CopyMap is passed by ref to the model's GenerateCopies. FinishModelChange then registers
        /// the copies and restarts the pipeline from the model.
        /// </summary>
        private Change CopyModelAndLoads(IEnumerable<StructureObject> itemsToCopy, IEnumerable<Load> loadsToCopy, CopyInformation copyInformation)
        {
            var change = StartModelChange();

            var copyMap = new CopyMap();
            mModel.GenerateCopies(itemsToCopy, copyInformation, change, ref copyMap);

            FinishModelChange(change);
            return change;
        }

        #endregion

        #region Creation

        /// <summary>
        /// Criteria is built first because Model and LoadManager both take it. The criteria and
        /// whatever the load manager adds share one local Change, and RegisterNewObjects gives IDs
        /// to every entry still at -1. That Change never reaches FinishChange or the report
        /// manager. The pipeline and report manager receive this Project before mStickeyNotes and
        /// mColumnLines are set.
        /// </summary>
        public Project(Action<Change> analysisDoneMessenger)
        {
            mNextID = 0;

            mResults = new List<ResultCase>();
            mInteractionDiagrams = new List<IDiagram>();
            mUncrackedResults = null;
            mCrackedResults = null;
            mInitialStiffness = null;

            var change = new Change(ChangeType.Data);

            mCriteria = new Criteria();
            mModel = new Model(mCriteria);
            change.Add(mCriteria);

            mLoadManager = new LoadManager(mCriteria, change, /*skipAssignServicePattern:*/ false);

            RegisterNewObjects(change);

            mTaskDoneMessenger = analysisDoneMessenger;
            mAllSelectableObjectCache = null;

            mClipBoard = new List<BaseData>();

            mPipeLine = new AnalysisPipeline(this);

            mReportManager = new ReportManager(this);

            mStickeyNotes = new NoteCollection();

            mMeshingInfo = null;
            mAnalysisInfo = null;

            mColumnLines = new ColumnLines();
        }

        #endregion

        #region Register It

        /// <summary>
        /// Runs only when the Change has no error. In that case nothing is given an ID, notified,
        /// cleaned, or reported. The order matters. New objects get IDs first. Then modifications
        /// run, which can add objects or mark more for removal. Then removals run, which cascade
        /// through NotifyDelete. Clean and the report manager come last. An error set by
        /// RegisterModifications or UnRegisterObjects does not stop the later steps, because the
        /// check happens only once at the start.
        /// </summary>
        private void FinishChange(Change change)
        {
            if (change.ErrorMsg == null)
            {
                RegisterNewObjects(change);
                RegisterModifications(change);
                UnRegisterObjects(change);
                change.Clean();

                mReportManager.OnChange(change);
            }
        }

        /// <summary>
        /// Always gives the object a new ID, even if it already has one. The change may be null, as
        /// in AnalysisDone, in which case the object only gets an ID and is not recorded anywhere.
        /// </summary>
        public void RegisterNewObject(BaseData obj, Change change)
        {
            obj.PrivateProjectSetID(++mNextID);
            mAllSelectableObjectCache = null;
            change?.Add(obj);
        }

        /// <summary>
        /// Only entries still at -1 are numbered, so registered objects keep their IDs. For
        /// example, with mNextID at 7, two new objects get 8 and 9 and mNextID ends at 9.
        /// </summary>
        private void RegisterNewObjects(Change change)
        {
            foreach (var added in change.Added)
            {
                if (added.ID == -1)
                {
                    added.PrivateProjectSetID(++mNextID);
                }
            }

            mAllSelectableObjectCache = null;
        }

        /// <summary>
        /// Each removed object is asked through NotifyDelete which dependent objects must also go,
        /// which were modified, and which are now broken. The combined removal set is deleted once
        /// per object and recorded as removed in the Change, then taken out of the modified and
        /// broken lists. Modified dependents with a negative ID are new and get an ID; the rest are
        /// recorded as modified. Broken dependents set an error only if none was set before.
        /// </summary>
        private void UnRegisterObjects(Change change)
        {
            var observersToRemove = new List<BaseData>();
            var observersToNotify = new List<BaseData>();
            var observersMightBecomeInvalid = new List<BaseData>();
            var brokenObservers = new List<BaseData>();
            foreach (var rm in change.Removed)
            {
                observersToRemove.Add(rm);

                var res = rm.NotifyDelete();
                observersToRemove.AddRange(res.ObserversToRemove);
                observersToNotify.AddRange(res.ModifiedObservers);
                brokenObservers.AddRange(res.BrokenObservers);
            }

            // Distinct stops an object that several deletions cascade to from being deleted twice.
            var distincts = observersToRemove.Distinct();
            foreach (var x in distincts)
            {
                x.PrivateProjectDelete();
                change.Remove(x);
                observersToNotify.Remove(x);
                brokenObservers.Remove(x);
            }

            foreach (var o in observersToNotify.Distinct())
            {
                // A notified observer with a negative ID was created by the cascade. It gets a
                // fresh ID here and is recorded as added rather than modified.
                if (o.ID < 0)
                {
                    o.PrivateProjectSetID(++mNextID);
                    change.Add(o);
                }
                else change.Modify(o);
            }

            if (brokenObservers.Any() && change.ErrorMsg == null)
            {
                // The first broken observer's IsValid message becomes the error. CheckCondition
                // flags the case where IsValid returns null, and the fixed text below still
                // guarantees a non-null error.
                change.ErrorMsg = brokenObservers[0].IsValid();
                Debugging.CheckCondition(change.ErrorMsg != null);
                if (change.ErrorMsg == null) change.ErrorMsg = "Unable to perform operation";
            }
            change.ElimiateDuplicates();

            mAllSelectableObjectCache = null;
            // Removed objects must also leave the clipboard, or a later paste could copy deleted
            // objects.
            foreach (var rm in change.Removed)
            {
                mClipBoard.Remove(rm);
            }
        }

        /// <summary>
        /// Like UnRegisterObjects, but driven by NotifyModify on each modified object. Observers
        /// marked for removal are only added to the Change here. FinishChange calls
        /// UnRegisterObjects next, and that call runs their delete cascade. Unlike
        /// UnRegisterObjects, a broken observer overwrites any error already present.
        /// </summary>
        private void RegisterModifications(Change change)
        {
            var observersToRemove = new List<BaseData>();
            var observersToNotify = new List<BaseData>();
            var brokenObservers = new List<BaseData>();
            foreach (var mod in change.Modified)
            {
                var res = mod.NotifyModify();
                observersToRemove.AddRange(res.ObserversToRemove);
                observersToNotify.AddRange(res.ModifiedObservers);
                brokenObservers.AddRange(res.BrokenObservers);
            }

            // ID > -1 and ID == -1 split the notified observers into existing objects, recorded as
            // modified, and new ones, which are numbered and recorded as added.
            change.ModifyRange(observersToNotify.Where(ond => ond.ID > -1));
            foreach (var o in observersToNotify.Where(ond => ond.ID == -1))
            {
                o.PrivateProjectSetID(++mNextID);
                change.Add(o);
            }
            change.RemoveRange(observersToRemove);
            change.ElimiateDuplicates();
            if (brokenObservers.Count > 0)
            {
                change.ErrorMsg = brokenObservers[0].IsValid();
                Debugging.CheckCondition(change.ErrorMsg != null);
                if (change.ErrorMsg == null) change.ErrorMsg = "Unable to perform operation";
            }
            mAllSelectableObjectCache = null;
        }

        #endregion

        #region AutoAdvanceSystem

        /// <summary>
        /// Invalidates before any edit is attempted. The pipeline stops at the model level and the
        /// mesh and results are deleted, so the Change carries DeleteMesh and DeleteAnalysisResults
        /// even if the edit later fails.
        /// </summary>
        private Change StartModelChange()
        {
            var change = new Change(ChangeType.Data);
            InvalidateMesh(change);
            return change;
        }

        /// <summary>
        /// A load edit leaves the mesh in place. It only stops the load level of the pipeline and
        /// deletes the analysis results.
        /// </summary>
        private Change StartLoadChange()
        {
            var change = new Change(ChangeType.Data);
            InvalidateLoads(change);
            return change;
        }

        /// <summary>
        /// Uses the Criteria change type but invalidates like a model edit, because criteria
        /// changes affect meshing.
        /// </summary>
        private Change StartCriteriaChange()
        {
            var change = new Change(ChangeType.Criteria);
            InvalidateMesh(change);
            return change;
        }

        /// <summary>
        /// Decides whether the model boundary must be rebuilt. That happens when any Area or Vertex
        /// is added, modified or removed, or when ColumnLines changes while areas exist. It then
        /// builds the area list as it will be after the edit and cleans up vertices against it.
        /// Next it registers everything through FinishChange. Finally it resets and validates the
        /// boundary if needed, and restarts the pipeline from the model unless an error occurred at
        /// any point.
        /// </summary>
        private void FinishModelChange(Change change)
        {
            var needsModelMove = false;
            if (!change.HasError)
            {
                var modifications = change.Added.ToList();
                modifications.AddRange(change.Modified.ToList());
                modifications.AddRange(change.Removed.ToList());
                if (modifications.Any(bd => bd is Area || bd is Vertex)) needsModelMove = true;
            }

            if (!change.HasError)
            {
                var modifications = change.Added.ToList();
                modifications.AddRange(change.Modified.ToList());
                modifications.AddRange(change.Removed.ToList());
                if (modifications.Any(o => o is ColumnLines) && Areas.Count() > 0) needsModelMove = true;
            }

            if (!change.HasError)
            {
                var areas = new List<Area>(Areas);
                // Example: with Areas A1, A2, A3, Removed A2, Modified A1 and Added A4, the list
                // goes to [A3] after both RemoveAll calls and to [A3, A4, A1] after both AddRange
                // calls. Matching is by ID.
                areas.RemoveAll(ar => change.Removed.Any(rm => rm.ID == ar.ID));
                areas.RemoveAll(ar => change.Modified.Any(rm => rm.ID == ar.ID));
                areas.AddRange(change.Added.OfType<Area>());
                areas.AddRange(change.Modified.OfType<Area>());

                if (needsModelMove)
                {
                    foreach (var rem in change.Removed)
                    {
                        // NotifyDelete is called here only to find areas that a removal will
                        // cascade to, so they are left out before CleanUpVerts. UnRegisterObjects
                        // calls NotifyDelete again during FinishChange.
                        foreach (var ob in rem.NotifyDelete().ObserversToRemove.Where(ob => ob is Area))
                        {
                            areas.Remove((Area)ob);
                        }
                    }
                }

                Utilities.CleanUpVerts(change, areas, mModel.Vertices);
            }

            // Registration has to come before ResetBoundary and ValidateMove, so those see the
            // objects with their IDs and their final state.
            FinishChange(change);

            if (!change.HasError)
            {
                if (needsModelMove)
                {
                    mModel.ResetBoundary();
                    // ValidateMove can put an error in the Change. The pipeline then stays
                    // stopped, but the mesh and results were already deleted when the change
                    // started.
                    if (!change.HasError) mModel.ValidateMove(change);
                }
                if (!change.HasError)
                {
                    StartAtModel(change);
                }
            }
        }

        /// <summary>
        /// Same shape as FinishModelChange, but with no boundary work. On success the pipeline
        /// restarts from the loads stage rather than from meshing.
        /// </summary>
        private void FinishLoadChange(Change change)
        {
            if (!change.HasError)
            {
                var modifications = change.Added.ToList();
                modifications.AddRange(change.Modified.ToList());
                modifications.AddRange(change.Removed.ToList());
            }

            FinishChange(change);

            if (!change.HasError)
            {
                StartAtLoads(change);
            }
        }

        /// <summary>
        /// The load manager reacts to the new criteria first, so any objects it adds or modifies
        /// are in the Change before FinishChange registers them. Success restarts from the model.
        /// Returning the Change lets ModifyCriteria end with a single return.
        /// </summary>
        private Change FinishCriteriaChange(Change change)
        {
            mLoadManager.OnCriteriaModified(change);

            FinishChange(change);

            if (!change.HasError) StartAtModel(change);

            return change;
        }

        #endregion

        #region Model
        /// <summary>
        /// Returns a new list of reinforcement points first, then vertices. Each entry copies the
        /// name, X, Y and current selection state, so later edits do not change it.
        /// </summary>
        public IReadOnlyList<NamedPoint> GetNamedPoints()
        {
            return Reinforcement.Select(ps => new NamedPoint(ps.Name, ps.X, ps.Y, ps.IsSelected)).Concat(Vertices.Select(pt => new NamedPoint(pt.Name, pt.X, pt.Y, pt.IsSelected))).ToList();
        }

        public Cartesian VerticalDirection => mCriteria.VerticalDirection;

        public Change InsertVertex(Vertex v1, Vertex v2)
        {
            var change = StartModelChange();
            mModel.InsertVertex(v1, v2, change);
            FinishModelChange(change);
            return change;
        }

        #region DXF

        /// <summary>
        /// StartModelChange has already cleared the mesh and results. Only IXRARIXException is
        /// turned into an error message; any other exception leaves without reaching
        /// FinishModelChange.
        /// </summary>
        public Change ImportDxf(string filePath, IDXFImportControl control)
        {
            var change = StartModelChange();
            try
            {
                mModel.ImportDxf(filePath, control, change);
            }
            catch (IXRARIXException e)
            {
                // A drawing that can't be read (a DWG, a binary or broken DXF) fails the command.
                change.ErrorMsg = e.Message;
            }
            FinishModelChange(change);
            return change;
        }

        /// <summary>
        /// Only reads the model. It creates no Change and leaves the pipeline alone.
        /// </summary>
        public bool ExportDxf(string filePath, IDXFExportControl control)
        {
            return mModel.ExportDxf(filePath, control);
        }

        #endregion

        #region Reinforcement

        /// <summary>
        /// The null is cast to Reinforcement to choose the model overload that takes a template.
        /// </summary>
        public Change AddReinforcement(IPoint3D p1)
        {
            var change = StartModelChange();
            mModel.AddReinforcement(p1, change, (Reinforcement)null);
            FinishModelChange(change);
            return change;
        }

        public Change AddReinforcement(IEnumerable<IPoint3D> pts, ReinforcementSection shape)
        {
            var change = StartModelChange();
            mModel.AddReinforcement(pts, shape, change);
            FinishModelChange(change);
            return change;
        }

        /// <summary>
        /// Like every model edit here, this wraps one model call between StartModelChange and
        /// FinishModelChange, so the mesh and results are rebuilt after any reinforcement change.
        /// </summary>
        public Change ModifyReinforcment(Reinforcement original, Reinforcement template)
        {
            var change = StartModelChange();
            mModel.ModifyReinforcement(original, template, change);
            FinishModelChange(change);
            return change;
        }

        public Change ModifyReinforcement(ModificationSet<Reinforcement> reinforcement)
        {
            var change = StartModelChange();
            mModel.ModifyReinforcement(reinforcement, change);
            FinishModelChange(change);
            return change;
        }

        public Change ModifyMaterial(IEnumerable<Reinforcement> reinforcement, Steel material)
        {
            var change = StartModelChange();
            mModel.ModifyMaterial(reinforcement, material, change);
            FinishModelChange(change);
            return change;
        }

        public Change ModifyReinforcement(IEnumerable<Reinforcement> reinforcement, ISection newSection)
        {
            var change = StartModelChange();
            mModel.ModifyReinforcement(reinforcement, newSection, change);
            FinishModelChange(change);
            return change;
        }
        public Change MoveReinforcement(IEnumerable<Reinforcement> parts, double dx, double dy)
        {
            var change = StartModelChange();
            mModel.MoveReinforcement(parts, dx, dy, change);
            FinishModelChange(change);
            return change;
        }

        #endregion

        #region Plate

        /// <summary>
        /// Area changes always set needsModelMove in FinishModelChange, so the boundary is reset
        /// and the move validated after each add.
        /// </summary>
        public Change AddArea(IEnumerable<IPoint3D> nodes)
        {
            var change = StartModelChange();
            mModel.AddArea(nodes, change);
            FinishModelChange(change);
            return change;
        }

        public Change ModifyAreas(ModificationSet<Area> areas)
        {
            var change = StartModelChange();
            mModel.ModifyAreas(areas, change);
            FinishModelChange(change);
            return change;
        }

        public Change MergeAreas()
        {
            var change = StartModelChange();
            mModel.MergeAreas(change);
            FinishModelChange(change);
            return change;
        }

        public Change AddRectangleBoundary(IPoint3D center, double width, double height)
        {
            var change = StartModelChange();
            mModel.AddRectangleBoundary(center, width, height, change);
            FinishModelChange(change);
            return change;
        }

        public Change AddCircleBoundary(IPoint3D center, double radius)
        {
            var change = StartModelChange();
            mModel.AddCircleBoundary(center, radius, change);
            FinishModelChange(change);
            return change;
        }

        /// <summary>
        /// sides and angle go straight to the model. This method checks neither.
        /// </summary>
        public Change AddEqualSidePolygonBoundary(IPoint3D center, double radius, int sides, double angle)
        {
            var change = StartModelChange();
            mModel.AddEqualSidePolygonBoundary(center, radius, sides, angle, change);
            FinishModelChange(change);
            return change;
        }
        
        public Change MoveArea(Area original, IPoint3D move)
        {
            var change = StartModelChange();
            mModel.MoveArea(original, move, change);
            FinishModelChange(change);
            return change;
        }

        #endregion
        #region Quick Add

        /// <summary>
        /// Runs as a single model change, so everything QuickAdd creates is registered and triggers
        /// one pipeline restart.
        /// </summary>
        public Change QuickAdd(QuickAddResult result)
        {
            var change = StartModelChange();
            mModel.QuickAdd(result, change);
            FinishModelChange(change);
            return change;
        }

        #endregion
        #region Vertex

        public Change ModifyVertices(ModificationSet<Vertex> verts)
        {
            var change = StartModelChange();
            mModel.ModifyVertices(verts, change);
            FinishModelChange(change);
            return change;
        }

        #endregion
        #region Readonly

        public IEnumerable<Reinforcement> Reinforcement => mModel.Reinforcement;

        public IEnumerable<RebarTriangle> Plates => mModel.Plates;

        public IReadOnlyList<Area> Areas => mModel.Areas;

        public Area NextAreaTemplate => mModel.NextAreaTemplate;

        public IEnumerable<Vertex> Vertices => mModel.Vertices;

        /// <summary>
        /// Recreates empty column lines if the field is null. Members that read mColumnLines
        /// directly, such as AddColumnLines and AllSelectableObjects, do not get this fallback.
        /// </summary>
        public ColumnLines ColumnLines
        {
            get
            {
                if (mColumnLines == null)
                {
                    mColumnLines = new ColumnLines(new List<IPoint3D>(), new List<IPoint3D>(), new List<ILine3D>());
                }
                return mColumnLines;
            }
        }

        /// <summary>
        /// Rebuilds the grid lines from vertex and reinforcement positions, with no extra lines. It
        /// creates no Change, so nothing is registered, reported or restarted.
        /// </summary>
        public void UpdateColumnLines()
        {
            var verts = new List<IPoint3D>();
            verts.AddRange(Vertices);
            var allRebar = new List<IPoint3D>();
            allRebar.AddRange(Reinforcement);

            ColumnLines.UpdateGridLines(verts, allRebar, new List<ILine3D>());
        }
        #endregion

        #endregion

        #region Load Manager

        public IReadonlyLoadManager LoadManager => mLoadManager;

        public string NextCaseName<T>() where T : BaseData => mLoadManager.NextCaseName<T>();

        /// <summary>
        /// Goes through the model change path rather than the load path, so adding a blank Load to
        /// the case also deletes the mesh and restarts from meshing.
        /// </summary>
        public Change AddLoad(ServiceCase sc)
        {
            var change = StartModelChange();
            mLoadManager.AddLoad(new Load(), sc, change);
            FinishModelChange(change);
            return change;
        }

        /// <summary>
        /// Load-level edits from here on keep the mesh and restart only from the loads stage.
        /// </summary>
        public Change ModifyLoads(ModificationSet<Load> loads)
        {
            var change = StartLoadChange();
            mLoadManager.ModifyLoads(loads, change);
            FinishLoadChange(change);
            return change;
        }

        public Change ModifyActiveBldgCodes(IEnumerable<string> toEnable, IEnumerable<string> toDisable)
        {
            var change = StartLoadChange();
            mLoadManager.ModifyActiveBldgCodes(toEnable, toDisable, change);
            FinishLoadChange(change);
            return change;
        }

        public Change AddServiceCase(ServiceCase newCase)
        {
            var change = StartLoadChange();
            mLoadManager.Add(newCase, change);
            FinishLoadChange(change);
            return change;
        }

        public Change RemoveServiceCase(ServiceCase toRemove)
        {
            var change = StartLoadChange();
            mLoadManager.Remove(toRemove, change);
            FinishLoadChange(change);
            return change;
        }

        public Change RemoveServiceCases(IEnumerable<ServiceCase> toRemove)
        {
            var change = StartLoadChange();
            mLoadManager.Remove(toRemove, change);
            FinishLoadChange(change);
            return change;
        }

        public Change ModifyServiceCase(ServiceCase original, ServiceCase template)
        {
            var change = StartLoadChange();
            mLoadManager.Modify(original, template, change);
            FinishLoadChange(change);
            return change;
        }

        public Change AddCustomCombinations(List<List<Tuple<string, ServiceCase, double>>> combinations)
        {
            var change = StartLoadChange();
            mLoadManager.Add(combinations, change);
            FinishLoadChange(change);
            return change;
        }

        public Change AddCustomCombination(FactoredCombination toAdd)
        {
            var change = StartLoadChange();
            mLoadManager.AddCustomCombination(toAdd, change);
            FinishLoadChange(change);
            return change;
        }

        public Change ConvertCasesToCustom(IEnumerable<FactoredCombination> cases)
        {
            var change = StartLoadChange();
            mLoadManager.ConvertToCustom(cases, change);
            FinishLoadChange(change);
            return change;
        }

        public Change ModifyCustomCombinations(ModificationSet<FactoredCombination> cases)
        {
            var change = StartLoadChange();
            mLoadManager.Modify(cases, change);
            FinishLoadChange(change);
            return change;
        }

        public Change DeleteCustomCombinations(IEnumerable<FactoredCombination> cases)
        {
            var change = StartLoadChange();
            mLoadManager.Delete(cases, change);
            FinishLoadChange(change);
            return change;
        }

        /// <summary>
        /// StartLoadChange clears analysis results before the editor opens, whether or not the
        /// editor then changes anything.
        /// </summary>
        public Change ShowCombinationEditor()
        {
            var change = StartLoadChange();
            mLoadManager.ShowCombinationEditor(change);
            FinishLoadChange(change);
            return change;
        }

        public IEnumerable<Load> Loads => mLoadManager.AllLoads;

        public IReadOnlyList<ServiceCase> ServiceCases => mLoadManager.ServiceCases;

        #endregion

        #region Criteria

        public Criteria Criteria => mCriteria;

        /// <summary>
        /// The template is validated first and is copied into the original only if valid, so the
        /// Criteria object the model and loads hold keeps its identity. FinishCriteriaChange runs
        /// even on error; FinishChange then skips registration, and no restart happens.
        /// </summary>
        public Change ModifyCriteria(Criteria original, Criteria template)
        {
            Debugging.AssertObject(original, "original sent to ModifyCriteria");
            Debugging.AssertObject(template, "template sent to ModifyCriteria");

            var change = StartCriteriaChange();
            change.ErrorMsg = template.IsValid();

            if (change.ErrorMsg == null)
            {
                original.PrivateProjectAssignment(template);
                change.Modify(original);
            }

            return FinishCriteriaChange(change);
        }

        #endregion

        #region Model Meshing & Analysis

        public IReadonlyModel Model => mModel;

        public Change ChangeMaterial(Concrete newMaterial)
        {
            var change = StartModelChange();
            mModel.ChangeMaterial(newMaterial, change);
            FinishModelChange(change);
            return change;

        }

        /// <summary>
        /// Each object is recorded as removed. For a load, its Parent's DeleteLoad is also called.
        /// The load manager is told once afterwards if any load was in the set. The whole delete
        /// runs on the model path, so the mesh is rebuilt even when only loads are deleted.
        /// </summary>
        private Change Delete(IEnumerable<BaseData> toRemove)
        {
            var change = StartModelChange();

            foreach (var rm in toRemove)
            {
                change.Remove(rm);
                (rm as Load)?.Parent.DeleteLoad();
            }
            if (toRemove.Any(obj => obj is Load)) mLoadManager.OnLoadDelete(change);

            FinishModelChange(change);
            return change;
        }

        /// <summary>
        /// Only selected, visible structure objects, loads and sticky notes are deleted. Column
        /// lines are left to DeleteColumnLine. With nothing to delete, a fresh Change is used, so
        /// no invalidation happens unless a column line is replaced.
        /// </summary>
        public Change DeleteSelected(Func<BaseData, bool> isVisible)
        {
            var toRemove = AllSelectableObjects.Where(obj => obj.IsSelected && (obj is StructureObject || obj is Load || obj is StickeyNote) && isVisible(obj)).ToList();
            if (toRemove.Count == 0)
            {
                var change2 = new Change(ChangeType.Data);
                DeleteColumnLine(change2);
                return change2;
            }
            var change = Delete(toRemove);
            DeleteColumnLine(change);
            return change;
        }

        /// <summary>
        /// Only the first selected ColumnLines object is considered, and only when its selected
        /// grid line was user-modified. The deletion is made on a copy, which then replaces the
        /// current column lines through ReplaceColumnLines.
        /// </summary>
        private void DeleteColumnLine(Change change)
        {
            var obs = AllSelectableObjects.Where((obj) => obj is ColumnLines && obj.IsSelected);
            if (obs.Any())
            {
                var colLines = (ColumnLines)(obs.ElementAt(0));
                if (colLines.SelectedGridLine != null && colLines.SelectedGridLine.UserModified)
                {
                    var changedCopy = new ColumnLines(colLines);
                    changedCopy.DeleteSelectedGridLine();
                    ReplaceColumnLines(changedCopy, change);
                }
            }
        }

        /// <summary>
        /// The method argument is passed on to the model unchanged; how it reads x and y is decided
        /// there.
        /// </summary>
        public Change MoveModel(double x, double y, StructureObject.MoveMethod method)
        {
            var change = StartModelChange();

            mModel.MoveModel(x, y, method, change);

            FinishModelChange(change);

            return change;
        }

        public Change RotateModel(IPoint3D aboutPoint, double angle, bool onlySelection)
        {
            var change = StartModelChange();

            mModel.RotateModel(aboutPoint, angle, onlySelection, change);

            FinishModelChange(change);

            return change;
        }

        /// <summary>
        /// The model moves the grid line, and the column lines are recorded as modified.
        /// FinishModelChange then treats that as a reason to reset the boundary when areas exist.
        /// TrySelectNew is cleared after finishing.
        /// </summary>
        public Change MoveColumnLine(ColumnLineXY columnLine, IPoint3D toPoint)
        {
            var change = StartModelChange();

            mModel.MoveGridLine(columnLine, toPoint, change);
            change.Modify(mColumnLines);

            FinishModelChange(change);

            change.TrySelectNew = false;
            return change;
        }

        /// <summary>
        /// Passes the single line on as a sequence, so one and many lines go through the same
        /// validation and insertion.
        /// </summary>
        public Change AddColumnLine(ColumnLineXY columnLine)
        {
            return AddColumnLines(columnLine.SequenceOne());
        }

        public Change AddColumnLines(IEnumerable<ColumnLineXY> columnLines)
        {
            var change = StartModelChange();

            // The error is the IsValid result of the first entry only, checked against the
            // existing grid lines. For empty input FirstOrDefault gives null and nothing is added.
            change.ErrorMsg = columnLines.Select(cl => cl.IsValid(mColumnLines.GridLines)).FirstOrDefault();

            if (change.ErrorMsg == null)
            {
                foreach (var gridline in columnLines)
                {
                    // An X-direction line is placed by its Y value and any other line by its X.
                    // For example, an X-direction line at Y = 12 becomes AddGridLineAt(12, X,
                    // label).
                    var dist = gridline.Direction == ColumnLineXY.ETGridLineXYDir.X ? gridline.Y : gridline.X;

                    mColumnLines.AddGridLineAt(dist, gridline.Direction, gridline.Label);
                }
            }

            // The column lines are recorded as modified even when validation failed. FinishChange
            // then skips registration because the error is set.
            change.Modify(mColumnLines);
            FinishModelChange(change);

            return change;
        }

        /// <summary>
        /// A label change is written straight onto the given line and marks it user-modified,
        /// before any validation. The position is compared only along the axis that places the
        /// line: a Y-direction line compares X. For example, X 5 against template X 8 gives xDiff =
        /// -3, so the line is moved to template.StartPos. The result of Check replaces any error
        /// set by the move.
        /// </summary>
        public Change ModifyColumnLine(ColumnLineXY columnLine, ColumnLineXY template)
        {
            var change = StartModelChange();

            if (columnLine.Label != template.Label)
            {
                columnLine.UserModified = true;
                columnLine.Label = template.Label;
            }

            var xDiff = 0.0;
            var yDiff = 0.0;

            if (columnLine.Direction == ColumnLineXY.ETGridLineXYDir.Y)
            {
                xDiff = columnLine.X - template.X;
            }
            else
            {
                yDiff = columnLine.Y - template.Y;
            }

            if (xDiff.NotZero() || yDiff.NotZero())
            {
                mModel.MoveGridLine(columnLine, template.StartPos, change);
            }

            change.Modify(mColumnLines);

            change.ErrorMsg = mColumnLines.Check();

            FinishModelChange(change);

            return change;
        }

        /// <summary>
        /// The caller supplies the Change. The old column lines are recorded as removed, the
        /// template becomes current, and a full model finish runs, including a restart.
        /// </summary>
        public void ReplaceColumnLines(ColumnLines template, Change change)
        {
            change.Remove(mColumnLines);
            mColumnLines = template;

            FinishModelChange(change);
        }

        #endregion

        #region Selection System

        /// <summary>
        /// Built in this order: model objects, the load manager's objects, results, sticky notes,
        /// then the column lines. A rebuild also drops the result cache, so results are collected
        /// afresh.
        /// </summary>
        public IEnumerable<BaseData> AllSelectableObjects
        {
            get
            {
                if (mAllSelectableObjectCache == null)
                {
                    mAllSelectableResultObjectCache = null;
                    mAllSelectableObjectCache = new List<BaseData>();
                    mAllSelectableObjectCache.AddRange(mModel.AllSelectableObjects);
                    mLoadManager.AddAllSelectableObjects(mAllSelectableObjectCache);
                    mAllSelectableObjectCache.AddRange(AllSelectableResultObjects);
                    mAllSelectableObjectCache.AddRange(mStickeyNotes);
                    mAllSelectableObjectCache.Add(mColumnLines);
                }
                return mAllSelectableObjectCache;
            }
        }

        public IEnumerable<StructureObject> AllSelectableModelObjects => mModel.AllSelectableObjects;

        /// <summary>
        /// For each result case, the reinforcement results come first, then after all of them each
        /// case's concrete result.
        /// </summary>
        public IEnumerable<Result> AllSelectableResultObjects
        {
            get
            {
                if (mAllSelectableResultObjectCache == null)
                {
                    mAllSelectableResultObjectCache = new List<Result>();
                    mAllSelectableResultObjectCache.AddRange(mResults.SelectMany(r => r.ReinforcementResults));
                    mAllSelectableResultObjectCache.AddRange(mResults.Select(r => r.ConcreteResult));
                }
                return mAllSelectableResultObjectCache;
            }
        }

        /// <summary>
        /// SelectedItems uses the full cache. SelectedLoads comes from the load manager. The model
        /// and result variants return lists built at the time of the call.
        /// </summary>
        public IEnumerable<BaseData> SelectedItems => Selection.SelectedItems(AllSelectableObjects);
        public IEnumerable<Load> SelectedLoads => mLoadManager.SelectedLoads;
        public IEnumerable<StructureObject> SelectedModelObjects => AllSelectableModelObjects.Where(o => o.IsSelected).ToList();
        public IEnumerable<Result> SelectedResultObjects => AllSelectableResultObjects.Where(o => o.IsSelected).ToList();

        public bool HaveSelection => SelectedItems.Any();

        /// <summary>
        /// Selection changes go only to the report manager through FinishSelectionChange. They skip
        /// ID registration and never touch the pipeline.
        /// </summary>
        public Change UnselectAllData() => Selection.UnselectAllData(AllSelectableObjects).Tee(FinishSelectionChange);
        public Change InvertSelection() => Selection.InvertSelection(AllSelectableObjects).Tee(FinishSelectionChange);

        public Change ChangeSelection(BaseData item, bool isCtrlKeyDown, bool isShiftKeyDown)
            => Selection.ChangeSelection(AllSelectableObjects, item, isCtrlKeyDown, isShiftKeyDown).Tee(FinishSelectionChange);

        public Change ChangeSelection(IEnumerable<BaseData> itemList, bool isCtrlKeyDown)
            => Selection.ChangeSelection(AllSelectableObjects, itemList, isCtrlKeyDown).Tee(FinishSelectionChange);

        private void FinishSelectionChange(Change c) => mReportManager.OnChange(c);

        #endregion

        #region Persistence

        /// <summary>
        /// The same constant is written first and last as a frame, which Read checks against. The
        /// order is mNextID, criteria, model, loads, reports, notes, column lines. Read must
        /// consume them in exactly this order.
        /// </summary>
        public void Write(BinaryWriter stream)
        {
            stream.Write(20171012);
            stream.Write(mNextID);
            mCriteria.Write(stream);

            mModel.Write(stream);
            mLoadManager.Write(stream);
            mReportManager.Write(stream);
            mStickeyNotes.Write(stream);
            mColumnLines.Write(stream);
            stream.Write(20171012);
        }

        /// <summary>
        /// First stops the pipeline and deletes the mesh and results, and empties the clipboard.
        /// The shared ReadReference lets later sections resolve references to earlier ones; the
        /// criteria is added with SetObject right after it is read. Reports are cleared before
        /// reading. The closing constant is checked against the version read at the start. Only
        /// after the whole stream is read does the first error throw. The first warning is
        /// returned. The pipeline is not restarted here.
        /// </summary>
        public string Read(BinaryReader stream)
        {
            var change = new Change(ChangeType.Data);
            InvalidateAll(change);

            mClipBoard.Clear();

            var version = ReadFile.CheckVersion(stream, "Project", 20171012);
            mNextID = stream.ReadInt32();
            var readRef = new ReadReference();
            mCriteria.Read(stream, readRef);
            readRef.SetObject(mCriteria);
            mModel.Read(stream, readRef);
            mLoadManager.Read(stream, readRef);

            mReportManager.ClearProjectReports();
            mReportManager.Read(stream);

            mStickeyNotes.Read(stream, readRef);

            mColumnLines.Read(stream, readRef);

            ReadFile.DoubleCheckVersion(stream, version);

            mAllSelectableObjectCache = null;

            if (readRef.FirstError != null) throw new IXRARIXException(readRef.FirstError);

            return readRef.FirstWarning;
        }

        #endregion

        #region Analysis

        /// <summary>
        /// True when the model has at least one vertex.
        /// </summary>
        public bool CanAnalyze => mModel.Vertices.Any();

        /// <summary>
        /// Returns the first result case that contains the given result, or null if none does.
        /// </summary>
        public ResultCase FindCase(Result result) => mResults?.FirstOrDefault(r => r.Contains(result));

        #endregion

        #region Results

        #region Reports

        public IProgramTextReport ActiveTextReport => mReportManager.ActiveTextReport;

        /// <summary>
        /// A null report asks for an empty report instead. Report changes skip FinishChange and the
        /// pipeline.
        /// </summary>
        public Change CreateReport(TextReport report)
        {
            var change = new Change(ChangeType.ReportCreated);
            if (report == null) mReportManager.CreateEmptyReport(change);
            else mReportManager.CreateReport(report, change);

            return change;

        }

        /// <summary>
        /// Reports on the selected model objects and loads. It returns an error Change when nothing
        /// is selected or the built report has no tables. The message reads loadCase.Name, so
        /// loadCase must not be null on that path.
        /// </summary>
        public Change CreateSelectedModelReport(ServiceCase loadCase)
        {
            var objects = new List<IBaseData>();
            objects.AddRange(SelectedModelObjects);
            objects.AddRange(SelectedLoads);
            if (objects.Any())
            {
                var report = new TextReport(this, loadCase, objects);
                if (report.IncludedTables.Any())
                {
                    return CreateReport(report);
                }
            }

            return new Change(ChangeType.ReportCreated) { ErrorMsg = "Nothing was found to report in the structure or '" + loadCase.Name + "'." };
        }

        /// <summary>
        /// Checks only that some result is selected. The report is then built from the whole case,
        /// and an empty table set gives the error message naming resultCase.FullName.
        /// </summary>
        public Change CreateSelectedResultReport(ResultCase resultCase)
        {
            if (SelectedResultObjects.Any())
            {
                var report = new TextReport(this, resultCase);

                if (report.IncludedTables.Any())
                {
                    return CreateReport(report);
                }
            }

            return new Change(ChangeType.ReportCreated) { ErrorMsg = "Nothing was found to report in '" + resultCase.FullName + "'." };
        }

        public Change CreateFullProjectReport()
        {
            var report = new FullReport(this);
            return CreateReport(report);
        }

        /// <summary>
        /// Each report command from here wraps one report manager call in a Change whose type tells
        /// the caller what was affected: table selection, settings or table list. None touches the
        /// model, registration or the pipeline.
        /// </summary>
        public Change ActiveReportSelectTable(string tableName)
        {
            var change = new Change(ChangeType.ReportTableSelect);
            mReportManager.ActiveReportSelectTable(tableName, change);
            return change;
        }

        public Change ActiveReportSortTableColumn(string tableName, int columnIndex)
        {
            var change = new Change(ChangeType.ReportSettings);
            mReportManager.ActiveReportSortTableOnColumn(tableName, columnIndex, change);
            return change;
        }

        public Change ActiveReportSetColumnJustification(ITableColumn column, Justification j)
        {
            var change = new Change(ChangeType.ReportSettings);
            mReportManager.ActiveReportSetColumnJustification(column, j, change);
            return change;
        }

        public Change ActiveReportRenameSelectedTable(string tableName)
        {
            var change = new Change(ChangeType.ReportSettings);
            mReportManager.ActiveReportRenameSelectedTable(tableName, change);
            return change;
        }

        public Change ActiveReportMoveTableColumn(string tableName, int iColumnFrom, int iColumnTo)
        {
            var change = new Change(ChangeType.ReportSettings);
            mReportManager.ActiveReportMoveTableColumn(tableName, iColumnFrom, iColumnTo, change);
            return change;
        }

        public Change ActiveReportChangeColumnWidths(string tableName, double[] fractions)
        {
            var change = new Change(ChangeType.ReportSettings);
            mReportManager.ActiveReportChangeColumnWidths(tableName, fractions, change);
            return change;
        }

        public Change ActiveReportRearrangeTables(IReadOnlyList<IReportTable> includedTables)
        {
            var change = new Change(ChangeType.ReportTables);
            mReportManager.ActiveReportRearrangeTables(includedTables, change);
            return change;
        }

        public Change ActiveReportAddTable(IReportTable table, int beforeTable)
        {
            var change = new Change(ChangeType.ReportTables);
            mReportManager.ActiveReportAddTable(table, beforeTable, change);
            return change;
        }

        public Change ActiveReportRemoveTable(IReportTable table)
        {
            var change = new Change(ChangeType.ReportTables);
            mReportManager.ActiveReportRemoveTable(table, change);
            return change;
        }

        public Change ActiveReportChangeFilter<T>(ModelObjectFilter filter)
        {
            var change = new Change(ChangeType.ReportSettings);
            mReportManager.ActiveReportChangeFilter<T>(filter, change);
            return change;
        }

        public Change ActiveReportChangePrefix<T>(string prefix)
        {
            var change = new Change(ChangeType.ReportSettings);
            mReportManager.ActiveReportChangePrefix<T>(prefix, change);
            return change;
        }

        public Change ActiveReportClearFilters()
        {
            var change = new Change(ChangeType.ReportSettings);
            mReportManager.ActiveReportClearFilters(change);
            return change;
        }

        public Change ActiveReportSortColumn(string header)
        {
            var change = new Change(ChangeType.ReportSettings);
            mReportManager.ActiveReportSortTableColumn(header, change);
            return change;
        }

        public Change ActiveReportSortOrder(ColumnSortOrder option)
        {
            var change = new Change(ChangeType.ReportSettings);
            mReportManager.ActiveReportSortOrder(option, change);
            return change;
        }

        public Change ActiveReportWidthType(TableWidthType width)
        {
            var change = new Change(ChangeType.ReportSettings);
            mReportManager.ActiveReportWidthType(width, change);
            return change;
        }

        public Change ActiveReportShowExtremes(ExtremeFilter value)
        {
            var change = new Change(ChangeType.ReportSettings);
            mReportManager.ActiveReportShowExtremes(value, change);
            return change;
        }

        public Change ActiveReportColumnsChanged(IReadOnlyList<ITableColumn> newCols)
        {
            var change = new Change(ChangeType.ReportSettings);
            mReportManager.ActiveReportColumnsChanged(newCols, change);
            return change;
        }

        public Change ActiveReportServiceCaseFilter(IReadOnlyList<string> caseNames)
        {
            var change = new Change(ChangeType.ReportSettings);
            mReportManager.ActiveReportServiceCaseFilter(caseNames, change);
            return change;
        }

        public Change ActiveReportResultCaseFilter(IReadOnlyList<string> caseNames)
        {
            var change = new Change(ChangeType.ReportSettings);
            mReportManager.ActiveReportResultCaseFilter(caseNames, change);
            return change;
        }

        public Change ActiveReportMemberResultLocations(int locations)
        {
            var change = new Change(ChangeType.ReportSettings);
            mReportManager.ActiveReportMemberResultLocations(locations, change);
            return change;
        }

        /// <summary>
        /// Only tells the report manager about the unit change; model data is not converted here.
        /// </summary>
        public Change UnitsChange()
        {
            var change = new Change(ChangeType.Units);
            mReportManager.OnChange(change);
            return change;
        }

        #endregion

        #region other

        public bool IsModelFreeFromProblems(List<string> listOfMessages, List<string> warningMessages)
        {
            return IsModelFreeFromProblems(Model, LoadManager, Criteria, listOfMessages, warningMessages);
        }

        /// <summary>
        /// Both lists are cleared first, so callers can reuse them. Errors come from the model and
        /// the load manager; warnings come only from the model. Warnings do not affect the result,
        /// which is true exactly when no errors were found.
        /// </summary>
        public static bool IsModelFreeFromProblems(IReadonlyModel model, IReadonlyLoadManager loadManager, Criteria criteria, List<string> errors, List<string> warningMessages)
        {
            errors.Clear();
            warningMessages.Clear();

            errors.AddRange(model.Problems());

            errors.AddRange(loadManager.Problems());

            warningMessages.AddRange(model.Warnings());

            return errors.Count == 0;
        }

        #endregion

        #region notes

        public IEnumerable<StickeyNote> Notes => mStickeyNotes;

        /// <summary>
        /// Notes use FinishChange directly, so adding or editing one gets IDs and reports without
        /// deleting the mesh or results.
        /// </summary>
        public Change AddNote(StickeyNote note)
        {
            Debugging.AssertObject(note, "note sent to VAProject.AddNode");
            var change = new Change(ChangeType.Data);
            mStickeyNotes.Add(note, change);
            FinishChange(change);
            return change;
        }

        public Change ModifyNote(StickeyNote original, StickeyNote template)
        {
            var change = new Change(ChangeType.Data);
            mStickeyNotes.Modify(original, template, change);
            FinishChange(change);
            return change;
        }

        #endregion

        #region size and bounding box

        public Point3D Size => mModel.Size;

        /// <summary>
        /// The model's box is scaled by 1.05 before it is returned.
        /// </summary>
        public Box3D BoundingBox(bool selectedItems)
        {
            var boundingBox = mModel.BoundingBox(selectedItems);
            boundingBox.Scale(1.05d);
            return boundingBox;
        }

        #endregion

        #region ConcreteBoundary

        public bool HasBoundaryAt(double x, double y) => mModel.HasConcreteBoundaryAt(x, y);

        public Area BoundaryAt(double x, double y) => mModel.ConcreteBoundaryAt(x, y);

        public IEnumerable<Area> BoundariesAt(double x, double y) => mModel.ConcreteBoundariesAt(x, y);

        #endregion

        #region Mesh
        public MeshData Mesh => mModel.Mesh;
        #endregion

        #region Results Data
        public IReadOnlyList<ResultCase> Results => mResults;
        public IReadOnlyList<IDiagram> InteractionDiagrams => mInteractionDiagrams;
        /// <summary>
        /// Returns the first diagram of type Surface, or null if there is none or it is not an
        /// InteractionSurface.
        /// </summary>
        public InteractionSurface Surface => mInteractionDiagrams?.FirstOrDefault(d => d.Type == DiagramType.Surface) as InteractionSurface;
        /// <summary>
        /// Slices the surface at the case's axial demand P. It returns null when the case, its
        /// demand or the surface is missing.
        /// </summary>
        public InteractionDiagram Diagram(ResultCase rc)
        {
            if (rc?.Demand == null) return null;
            var surface = Surface;
            if (surface == null) return null;
            return InteractionSlicer.PureBending(surface, rc.Demand.P);
        }
        public UncrackedResults UncrackedResults => mUncrackedResults;
        public CrackedResults CrackedResults => mCrackedResults;
        public InitialStiffness InitialStiffness => mInitialStiffness;
        #endregion

        #region INVALIDATE
        /// <summary>
        /// Clears the mesh and the meshing info, and flags the Change so listeners drop the mesh.
        /// </summary>
        private void DeleteMesh(Change change)
        {
            mModel.Mesh = null;
            change.DeleteMesh = true;
            mMeshingInfo = null;
        }

        /// <summary>
        /// Result objects are removed through a separate Change, so they go through NotifyDelete
        /// and leave the clipboard. Only the DeleteAnalysisResults flag reaches the caller's
        /// Change. All result stores and the result cache are then emptied, and the analysis info
        /// is cleared, so IsAnalysisDone turns false.
        /// </summary>
        private void DeleteAnalysisResults(Change change)
        {
            var modificationHack = new Change(ChangeType.Data);
            modificationHack.RemoveRange(mResults.SelectMany(r => r.Results));
            UnRegisterObjects(modificationHack);

            mResults.Clear();
            mInteractionDiagrams.Clear();
            mUncrackedResults = null;
            mCrackedResults = null;
            mInitialStiffness = null;
            mAllSelectableResultObjectCache = null;
            change.DeleteAnalysisResults = true;
            mAnalysisInfo = null;
        }

        #region Tell 'em

        /// <summary>
        /// Deletes the mesh and results and starts the pipeline from the beginning. The Change is
        /// local and is not returned.
        /// </summary>
        public void RestartAllWork()
        {
            var change = new Change(ChangeType.Data);
            StartAtModel(change);
        }

        /// <summary>
        /// Stops the pipeline at every level and deletes everything without restarting.
        /// </summary>
        public void BlastAllWork()
        {
            var change = new Change(ChangeType.Data);
            InvalidateAll(change);
        }

        public void StopAllWork()
        {
            mPipeLine.OnAllLevelChange();
        }
        #endregion

        #region OnChange

        /// <summary>
        /// Differs from InvalidateMesh only in the pipeline call: this one stops all levels, that
        /// one only from the model level down.
        /// </summary>
        public void InvalidateAll(Change change)
        {
            StopAllWork();
            DeleteAllResults(change);
        }

        private void InvalidateMesh(Change change)
        {
            mPipeLine.OnModelChange();
            DeleteAllResults(change);
        }

        private void InvalidateLoads(Change change)
        {
            mPipeLine.OnLoadLevelChange();
            DeleteResultsFromLoads(change);
        }

        #endregion

        #region Start Pipelines

        /// <summary>
        /// Deletes the mesh and results again immediately before starting the pipeline from the
        /// beginning.
        /// </summary>
        private void StartAtModel(Change change)
        {
            DeleteAllResults(change);
            mPipeLine.StartAtBegining();
        }

        private void StartAtLoads(Change change)
        {
            DeleteResultsFromLoads(change);
            mPipeLine.StartAtLoads();
        }

        #endregion

        #region Delete Methods

        /// <summary>
        /// DeleteResultsFromLoads and DeleteResultsFromAnalysis both end in DeleteAnalysisResults.
        /// So the mesh is deleted only on the model path, and the analysis results on every path.
        /// </summary>
        private void DeleteAllResults(Change change)
        {
            DeleteMesh(change);
            DeleteResultsFromLoads(change);
        }

        private void DeleteResultsFromLoads(Change change)
        {
            DeleteResultsFromAnalysis(change);
        }

        private void DeleteResultsFromAnalysis(Change change)
        {
            DeleteAnalysisResults(change);
        }

        #endregion

        #endregion

        #region UnityCheck

        /// <summary>
        /// One unity check per factored load whose GetUnity is not null. When there is no
        /// interaction surface, the sequence is empty.
        /// </summary>
        public IEnumerable<Unity> UnityChecks => from l in LoadManager.FactoredLoads select GetUnity(l) into u where u != null select u;

        /// <summary>
        /// Cuts the surface at the load's axial force P. If no slice is found, the ratio is 10 with
        /// no capacity point. A zero resultant moment gives 0. Otherwise a ray runs from the origin
        /// along the moment vector, stretched by 1e11 so it reaches past the diagram. The closed
        /// polygon's edges are walked, with the last edge wrapping to the first, and the first edge
        /// crossed gives the capacity. The ratio is |moment| / |capacity|.
        /// </summary>
        private Unity GetUnity(SectionLoad load)
        {
            if (Surface == null) return null;
            var diag = InteractionSlicer.PureBending(Surface, load.P);
            if (diag == null) return new Unity(10, null, load);
            if (load.ResultantMoment.IsZero()) return new Unity(0, Point3D.Origin, load);

            var mu = new Point3D(load.MX, load.MY);

            var ray = new Line3D(Point3D.Origin, new Point3D(mu.X * 1e11, mu.Y * 1e11));
            var capacity = (IPoint3D)Point3D.Origin;
            for (var i = 0; i < diag.XValues.Count; i++)
            {
                var start = new Point3D(diag.XValues[i], diag.YValues[i]);
                var j = i + 1;
                if (j == diag.XValues.Count) j = 0;
                var end = new Point3D(diag.XValues[j], diag.YValues[j]);
                var curve = new Line3D(start, end);

                var intersect = curve.SegmentIntersection(ray);

                if (intersect != null)
                {
                    capacity = intersect;
                    break;
                }
            }

            // Example: a moment of (30, 40) has magnitude 50; if the ray crosses an edge at (60,
            // 80), capacity is 100 and unity is 0.5. If no edge is crossed, capacity stays at the
            // origin, cap is 0, and the division yields positive infinity.
            var cap = Point3D.Origin.DistanceTo(capacity);
            return new Unity(Point3D.Origin.DistanceTo(mu) / cap, capacity, load);
        }
        #endregion

        #region Update Design

        /// <summary>
        /// With copy set, the model is deep-cloned against a cloned criteria, so meshing works on a
        /// snapshot that later edits cannot change. MeshRefinement is read from the live criteria
        /// either way.
        /// </summary>
        internal MeshingInput GetMeshingInput(bool copy)
        {
            IReadonlyModel toUse = mModel;
            if (copy)
            {
                var readRef = new ReadReference();
                var copyCriteria = mCriteria.DeepClone();
                toUse = mModel.DeepClone(readRef, copyCriteria);
            }

            return new MeshingInput(toUse, mCriteria.MeshRefinement);
        }

        /// <summary>
        /// One ReadReference is shared so the cloned load manager resolves its references to the
        /// cloned model and cloned criteria rather than the live ones.
        /// </summary>
        internal AnalysisInput GetAnalysisInput(bool copy)
        {
            var useModel = mModel;
            var useLoads = mLoadManager;
            var useCriteria = mCriteria;
            if (copy)
            {
                var readRef = new ReadReference();
                useCriteria = Criteria.DeepClone();
                useModel = mModel.DeepClone(readRef, useCriteria);
                useLoads = mLoadManager.DeepClone(readRef, useCriteria, useModel);
            }

            return new AnalysisInput(useModel, useLoads, useCriteria);
        }

        /// <summary>
        /// Deletes the mesh and all results before storing anything. The error heading from the
        /// task becomes the Change error, and the mesh is kept only when there is no error and it
        /// is not null. The meshing info is stored even on error, so IsMeshDone turns true then. A
        /// null result only clears and reports.
        /// </summary>
        internal void MeshingDone(MeshingResult result)
        {
            var change = new Change(ChangeType.MeshingDone);
            DeleteAllResults(change);
            if (result != null)
            {
                change.ErrorMsg = result.TaskInfo.Error?.Heading;
                if (change.ErrorMsg == null)
                {
                    if (result.Mesh != null) mModel.Mesh = result.Mesh;
                }
                mMeshingInfo = result.TaskInfo;
            }
            TaskDone(change);
        }

        /// <summary>
        /// Clears old analysis results first. Each new result object gets an ID without being added
        /// to any Change, and its case is appended. The uncracked, cracked, stiffness and task info
        /// are stored whether or not the task reported an error, so IsAnalysisDone turns true
        /// either way.
        /// </summary>
        internal void AnalysisDone(AnalysisResult result)
        {
            var change = new Change(ChangeType.AnalysisDone);
            DeleteResultsFromAnalysis(change);
            mAllSelectableResultObjectCache = null;
            if (result != null)
            {
                change.ErrorMsg = result.TaskInfo.Error?.Heading;
                if (change.ErrorMsg == null)
                {
                    foreach (var rc in result.Results)
                    {
                        foreach (var res in rc.Results)
                        {
                            RegisterNewObject(res, null);
                        }
                        mResults.Add(rc);
                    }
                    if (result.Diagrams != null && result.Diagrams.Any())
                    {
                        foreach (var d in result.Diagrams)
                        {
                            mInteractionDiagrams.Add(d);
                        }
                    }
                }
                mUncrackedResults = result.UncrackedResults;
                mCrackedResults = result.CrackedResults;
                mInitialStiffness = result.InitialStiffness;
                mAnalysisInfo = result.TaskInfo;
            }
            TaskDone(change);
        }

        /// <summary>
        /// The report manager sees the Change before the callback given to the constructor.
        /// </summary>
        private void TaskDone(Change change)
        {
            mReportManager.OnChange(change);
            mTaskDoneMessenger(change);
        }

        #endregion

        #region API To App

        public IEventTaskProgress Progress => mPipeLine.ProgressReporter;

        public TaskInfo MeshingInfo => mMeshingInfo;
        public TaskInfo AnalysisInfo => mAnalysisInfo;

        /// <summary>
        /// Both flags reflect only whether a TaskInfo was stored, not whether the task succeeded.
        /// </summary>
        public bool IsMeshDone => mMeshingInfo != null;
        public bool IsAnalysisDone => mAnalysisInfo != null;

        #endregion

        #region jump and setting
        /// <summary>
        /// When the other project has done work and changes to design,
        /// this method passes the information to this project to use.
        /// </summary>
        public void JumpToDesign(IProject _other)
        {
            JumpAll(_other);
        }

        /// <summary>
        /// The cast means only another Project can be passed; any other IProject throws
        /// InvalidCastException. Results are adopted first, then the pipeline is either told they
        /// exist or restarted.
        /// </summary>
        public void JumpAll(IProject _other)
        {
            var other = (Project)_other;
            AdoptAllResults(other);
            var change = new Change(ChangeType.Data);
            JumpOrStartAnalysis(change);
        }

        /// <summary>
        /// If both mesh and analysis info are present, the pipeline is told the analysis is done
        /// and nothing reruns. Otherwise it restarts from the model with a new Change.
        /// </summary>
        bool JumpOrStartAnalysis(Change change)
        {
            if (IsMeshDone && IsAnalysisDone)
            {
                mPipeLine.AssumeAnalysisDone();
                return true;
            }
            else
            {
                StartAtModel(new Change(ChangeType.Data));
                return false;
            }
        }

        #endregion

        #region Adoption

        #region Adopt It!
        private void AdoptAllResults(Project other)
        {
            AdoptResultsToDesign(other);
        }
        /// <summary>
        /// First clears all of this project's work. The read reference is built from this project's
        /// model and loads, so the deep-cloned result cases refer to this project's objects rather
        /// than the other's. The mesh, diagrams, task infos and stored result objects are assigned
        /// directly from the other project, not cloned.
        /// </summary>
        private void AdoptResultsToDesign(Project other)
        {
            #region clear of data
            BlastAllWork();
            #endregion

            var project = mModel.BuildReadReference().Add(mLoadManager.BuildReadReference());

            mModel.Mesh = other.mModel.Mesh;
            mMeshingInfo = other.mMeshingInfo;

            mResults.AddRange(other.mResults.Select(r => r.DeepClone(project)));
            mInteractionDiagrams.AddRange(other.mInteractionDiagrams);
            mAnalysisInfo = other.mAnalysisInfo;
            mUncrackedResults = other.mUncrackedResults;
            mCrackedResults = other.CrackedResults;
            mInitialStiffness = other.InitialStiffness;
        }
        #endregion

        #endregion

        #endregion

    }
}
