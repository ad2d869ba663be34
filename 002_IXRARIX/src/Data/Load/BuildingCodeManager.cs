using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.Load
{
    /// <summary>
    /// The building codes a project has enabled and the combinations they make from its service
    /// cases.
    /// </summary>
    public class BuildingCodeManager<T> where T : class, IServiceCase, IID
    {
        private readonly ICodeCombinationCriteria mCriteria;
        private readonly Func<BaseFactoredCombination<T>> mFactory;
        private readonly bool mIncludeInAnalysis;
        /// <summary>
        /// Enabled codes, in the order enabled, with the combination type their combinations get.
        /// </summary>
        private readonly List<(string Name, CombinationType Type)> mEnabled;
        private readonly List<BaseFactoredCombination<T>> mCombinations;

        /// <param name="factory">Makes the project's kind of combination.</param>
        /// <param name="includeInAnalysis">Whether the generated combinations are analysed.</param>
        public BuildingCodeManager(ICodeCombinationCriteria criteria, Func<BaseFactoredCombination<T>> factory, bool includeInAnalysis)
        {
            Debugging.AssertObject(criteria, "criteria sent to BuildingCodeManager");
            mCriteria = criteria;
            mFactory = factory;
            mIncludeInAnalysis = includeInAnalysis;
            mEnabled = new List<(string, CombinationType)>();
            mCombinations = new List<BaseFactoredCombination<T>>();
        }

        public IEnumerable<BaseFactoredCombination<T>> CodeCombinations => mCombinations;

        public IEnumerable<string> BuildingCodeNames => BuildingCodes.Names;

        public bool IsBuildingCodeEnabled(string codeName)
        {
            return mEnabled.Any(e => e.Name == codeName);
        }

        /// <summary>
        /// Enables a code whose combinations get the given type, and adds its combinations.
        /// </summary>
        public void ActivateCode(string codeName, CombinationType type, IEnumerable<T> serviceCases, List<double> liveLoadReductions)
        {
            BuildingCode code = BuildingCodes.Find(codeName);
            Debugging.AssertObject(code, "unknown building code " + codeName);
            DisableBuildingCode(codeName);
            mEnabled.Add((codeName, type));
            mCombinations.AddRange(code.Generate(serviceCases, mCriteria, type, mFactory, mIncludeInAnalysis, liveLoadReductions));
        }

        /// <summary>
        /// Enables a code with its own combination type (Strength for LRFD, Allowable for ASD).
        /// </summary>
        public void EnableBuildingCode(string codeName, IEnumerable<T> serviceCases, List<double> liveLoadReductions)
        {
            BuildingCode code = BuildingCodes.Find(codeName);
            Debugging.AssertObject(code, "unknown building code " + codeName);
            ActivateCode(codeName, code.CombinationType, serviceCases, liveLoadReductions);
        }

        public void DisableBuildingCode(string codeName)
        {
            mEnabled.RemoveAll(e => e.Name == codeName);
            mCombinations.RemoveAll(c => c.CodeName == codeName);
        }

        /// <summary>
        /// Makes the combinations of every enabled code afresh, e.g. after service cases, loads or
        /// the seismic criteria change.
        /// </summary>
        public void RegenerateBuildingCodeEquations(IEnumerable<T> serviceCases, List<double> liveLoadReductions)
        {
            mCombinations.Clear();
            foreach (var (name, type) in mEnabled)
            {
                mCombinations.AddRange(BuildingCodes.Find(name).Generate(serviceCases, mCriteria, type, mFactory, mIncludeInAnalysis, liveLoadReductions));
            }
        }

        #region Save/Load
        /// <param name="writeCombinations">Also write the combinations, so results that refer to them by
        /// ID still find them after a read.</param>
        public void Write(BinaryWriter stream, bool writeCombinations)
        {
            stream.Write(20250801);
            stream.Write(mEnabled.Count);
            foreach (var (name, type) in mEnabled)
            {
                stream.Write(name);
                stream.Write((int)type);
            }
            stream.Write(writeCombinations);
            if (writeCombinations)
            {
                stream.Write(mCombinations.Count);
                foreach (BaseFactoredCombination<T> combo in mCombinations)
                {
                    combo.Write(stream);
                }
            }
            stream.Write(20250801);
        }

        /// <summary>
        /// Combinations of a code that is no longer offered come back in converted instead, and the
        /// code is dropped.
        /// </summary>
        public void Read(BinaryReader stream, IReadReference project, out List<BaseFactoredCombination<T>> converted)
        {
            int version = ReadFile.CheckVersion(stream, "BuildingCodeManager", 20250801);
            converted = new List<BaseFactoredCombination<T>>();
            mEnabled.Clear();
            mCombinations.Clear();
            int count = stream.ReadInt32();
            for (int i = 0; i < count; i++)
            {
                string name = stream.ReadString();
                CombinationType type = (CombinationType)stream.ReadInt32();
                if (BuildingCodes.Find(name) != null)
                {
                    mEnabled.Add((name, type));
                }
            }
            if (stream.ReadBoolean())
            {
                count = stream.ReadInt32();
                for (int i = 0; i < count; i++)
                {
                    BaseFactoredCombination<T> combo = mFactory();
                    combo.Read(stream, project);
                    (IsBuildingCodeEnabled(combo.CodeName) ? mCombinations : converted).Add(combo);
                }
            }
            ReadFile.DoubleCheckVersion(stream, version);
        }
        #endregion
    }
}
