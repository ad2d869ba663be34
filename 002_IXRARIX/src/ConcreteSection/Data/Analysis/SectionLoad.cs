/*
 * Immutable axial force and two moments for one load case, with the case's ID, name and equation
 * text carried alongside.
 */
using System;

using MathNet.Numerics.LinearAlgebra.Double;

using IXRARIX.ConcreteSection.Data.Results;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.ConcreteSection.Data.Meshing;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Pipeline;

namespace IXRARIX.ConcreteSection.Data.Analysis
{
    public class SectionLoad
    {
        private readonly int mCaseID;
        private readonly string mCaseName;
        private readonly string mEffectiveEquation;
        private readonly double mP;
        private readonly double mMX;
        private readonly double mMY;

        public int CaseID => mCaseID;
        public string CaseName => mCaseName;
        public string EffectiveEquation => mEffectiveEquation;
        public double P => mP;
        public double MX => mMX;
        public double MY => mMY;

        /// <summary>
        /// Parameter order differs from field order: the force and the two moments come first, then
        /// id, name and equation.
        /// </summary>
        public SectionLoad(double p, double mx, double my, int id, string name, string effectiveEqu)
        {
            mCaseID = id;
            mCaseName = name;
            mEffectiveEquation = effectiveEqu;
            mP = p;
            mMX = mx;
            mMY = my;
        }

        /// <summary>
        /// Magnitude of the combined bending moment with signs dropped: MX = 3 and MY = -4 give 5.
        /// </summary>
        public double ResultantMoment => Math.Sqrt(MX * MX + MY * MY);
    }
}
