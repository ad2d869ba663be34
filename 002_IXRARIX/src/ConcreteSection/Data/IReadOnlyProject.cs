/*
 * Declares the read-only view of an open project that the user interface and the reports read: the
 * model, its loads and criteria, drawing aids, the current selection, the progress of meshing and
 * analysis, and their results and checks. Several members repeat what IReadonlyModel and
 * IReadonlyLoadManager expose, so callers can read them from the project directly.
 */
using System.Collections.Generic;
using IXRARIX.ConcreteSection.Data.Analysis;
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Data.Meshing;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Core.Pipeline;
using IXRARIX.Data;
using IXRARIX.Data.UI;

namespace IXRARIX.ConcreteSection.Data
{
    /// <summary>
    /// The open project as the user interface and the reports read it; every change goes through
    /// the controller's commands.
    /// </summary>
    public interface IReadOnlyProject
    {
        IReadonlyModel Model { get; }
        IReadonlyLoadManager LoadManager { get; }
        Criteria Criteria { get; }

        /// <summary>
        /// Areas and Vertices match members of the same names on IReadonlyModel.
        /// </summary>
        IReadOnlyList<Area> Areas { get; }
        IEnumerable<Vertex> Vertices { get; }
        ColumnLines ColumnLines { get; }
        void UpdateColumnLines();
        IEnumerable<StickeyNote> Notes { get; }
        IReadOnlyList<NamedPoint> GetNamedPoints();

        /// <summary>
        /// The All members list what can be selected; the Selected members list what is selected
        /// now, as all data, model objects or loads.
        /// </summary>
        IEnumerable<BaseData> AllSelectableObjects { get; }
        IEnumerable<StructureObject> AllSelectableModelObjects { get; }
        IEnumerable<BaseData> SelectedItems { get; }
        IEnumerable<StructureObject> SelectedModelObjects { get; }
        IEnumerable<Load> SelectedLoads { get; }
        bool HaveSelection { get; }

        bool CanAnalyze { get; }
        IEventTaskProgress Progress { get; }
        TaskInfo MeshingInfo { get; }
        TaskInfo AnalysisInfo { get; }
        UncrackedResults UncrackedResults { get; }
        CrackedResults CrackedResults { get; }

        IEnumerable<Reinforcement> Reinforcement { get; }
        /// <summary>
        /// IReadonlyLoadManager exposes the same list type under the same name.
        /// </summary>
        IReadOnlyList<ServiceCase> ServiceCases { get; }
        IEnumerable<Load> Loads { get; }
        IReadOnlyList<ResultCase> Results { get; }
        ResultCase FindCase(Result result);
        /// <summary>
        /// MeshData is the type that RunMesher wraps the finished CSMesh in.
        /// </summary>
        MeshData Mesh { get; }
        InteractionSurface Surface { get; }
        InteractionDiagram Diagram(ResultCase rc);
        IReadOnlyList<IDiagram> InteractionDiagrams { get; }
        IEnumerable<Unity> UnityChecks { get; }
        InitialStiffness InitialStiffness { get; }
        bool IsModelFreeFromProblems(List<string> listOfMessages, List<string> warningMessages);
    }
}
