/*
 * Bundles the read-only model, load manager and criteria for one analysis into an immutable
 * object. The constructor asserts each argument through Debugging.AssertObject, and the properties
 * return the stored references.
 */
using IXRARIX.ConcreteSection.Data.Loads;
using IXRARIX.ConcreteSection.Data.Meshing;
using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.ConcreteSection.Data.Analysis
{
    public class AnalysisInput
    {
        private readonly IReadonlyModel mModel;
        private readonly IReadonlyLoadManager mLoadManager;
        private readonly Criteria mCriteria;

        public IReadonlyModel Model => mModel;

        public IReadonlyLoadManager LoadManager => mLoadManager;

        public Criteria Criteria => mCriteria;

        /// <summary>
        /// Internal, so only code in the same assembly can build an input. All three assertions run
        /// before any field is assigned.
        /// </summary>
        internal AnalysisInput(IReadonlyModel model, IReadonlyLoadManager manager, Criteria criteria)
        {
            Debugging.AssertObject(model, "model sent to AnalysisInput");
            Debugging.AssertObject(manager, "load manager sent to AnalysisInput");
            Debugging.AssertObject(criteria, "criteria sent to AnalysisInput");

            mModel = model;
            mLoadManager = manager;
            mCriteria = criteria;
        }
    }
}
