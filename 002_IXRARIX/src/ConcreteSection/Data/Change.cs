using System.Collections.Generic;
using System.Linq;
using IXRARIX.Data;
using IXRARIX.Data.Management;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data
{
    /// <summary>
    /// The record of one command: the objects it added, modified and removed, and the error that
    /// stopped it. The project fills it while the command runs and the UI gets it afterwards.
    /// </summary>
    public class Change : IChange
    {
        private readonly List<BaseData> mAdded = new List<BaseData>();
        private readonly List<BaseData> mModified = new List<BaseData>();
        private readonly List<BaseData> mRemoved = new List<BaseData>();
        private readonly List<IReportTable> mTables = new List<IReportTable>();

        public Change(ChangeType type)
        {
            Type = type;
            TrySelectNew = true;
        }

        public ChangeType Type { get; }

        /// <summary>
        /// Null while the command succeeds; a message for the user once it fails.
        /// </summary>
        public string ErrorMsg { get; set; }

        public bool HasError => ErrorMsg != null;

        /// <summary>
        /// When set, the UI selects the objects the command added.
        /// </summary>
        public bool TrySelectNew { get; set; }

        /// <summary>
        /// Set when the command dropped the mesh.
        /// </summary>
        public bool DeleteMesh { get; set; }

        /// <summary>
        /// Set when the command dropped the analysis results.
        /// </summary>
        public bool DeleteAnalysisResults { get; set; }

        public IEnumerable<BaseData> Added => mAdded;
        public IEnumerable<BaseData> Modified => mModified;
        public IEnumerable<BaseData> Removed => mRemoved;

        public IEnumerable<BaseData> AddedModifiedOrRemoved => mAdded.Concat(mModified).Concat(mRemoved);

        public bool IncludedDelete => mRemoved.Count > 0;

        /// <summary>
        /// The report tables the command touched; the active report redraws them.
        /// </summary>
        public IEnumerable<IReportTable> Tables => mTables;
        public void AddTable(IReportTable table) => mTables.Add(table);
        public void AddTables(IEnumerable<IReportTable> tables) => mTables.AddRange(tables);

        public void Add(BaseData obj) => mAdded.Add(obj);
        public void AddRange(IEnumerable<BaseData> objs) => mAdded.AddRange(objs);

        public void Modify(BaseData obj) => mModified.Add(obj);
        public void ModifyRange(IEnumerable<BaseData> objs) => mModified.AddRange(objs);

        public void Remove(BaseData obj) => mRemoved.Add(obj);
        public void RemoveRange(IEnumerable<BaseData> objs) => mRemoved.AddRange(objs);

        /// <summary>
        /// Each object is listed once in each list, and a modification of an object that is also
        /// added or removed is dropped.
        /// </summary>
        public void ElimiateDuplicates()
        {
            Distinct(mAdded);
            Distinct(mModified);
            Distinct(mRemoved);
            mModified.RemoveAll(o => mAdded.Contains(o) || mRemoved.Contains(o));
        }

        /// <summary>
        /// After registration: duplicates go, and an object both added and removed by the command
        /// never reached the project, so it is listed in neither.
        /// </summary>
        public void Clean()
        {
            ElimiateDuplicates();
            var transient = mAdded.Where(o => mRemoved.Contains(o)).ToList();
            mAdded.RemoveAll(transient.Contains);
            mRemoved.RemoveAll(transient.Contains);
        }

        private static void Distinct(List<BaseData> list)
        {
            var distinct = list.Distinct().ToList();
            list.Clear();
            list.AddRange(distinct);
        }
    }
}
