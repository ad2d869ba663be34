/*
 * Describes a column's main bars and confinement, either ties or a spiral. The interface covers
 * size, count, yield strength and spacing, plus value equality, unit-system conversion, validation
 * and binary writing. Each change method returns an IColumnReinforcement instead of void, so
 * callers must keep the returned object.
 */
using System;
using BinaryWriter = System.IO.BinaryWriter;
using IXRARIX.Data.Shapes;

namespace IXRARIX.Design.Members.Concrete
{
    /// <summary>
    /// One interface to define how the reinforcing steel is arranged in a column.
    /// </summary>
    public interface IColumnReinforcement : IEquatable<IColumnReinforcement>
    {
        RebarSize BarSize { get; }
        int TotalBarCount { get; }
        double MainFy { get; }
        RebarSize ConfinementSize { get; }
        double ConfinementSpacing { get; }
        double ConfinementFy { get; }
        bool IsConfinementSpiral { get; }

        /// <summary>
        /// Each With call returns a reinforcement; whether the receiver itself changes depends on
        /// the implementation.
        /// </summary>
        IColumnReinforcement WithBarSize( RebarSize barSize );
        IColumnReinforcement WithMainFy( double Fy );
        IColumnReinforcement WithConfinementSize( RebarSize barSize );
        IColumnReinforcement WithConfinementSpacing( double spacing );
        IColumnReinforcement WithConfinementFy( double Fy );

        /// <summary>
        /// Conversion returns a new reference in the other unit system, which can matter because
        /// RebarSize holds both imperial and metric bars.
        /// </summary>
        IColumnReinforcement ToMetric();
        IColumnReinforcement ToImperial();

        /// <summary>
        /// Error checks the reinforcement alone, while ShapePatternError checks it against a given
        /// section.
        /// </summary>
        string Error();
        string ShapePatternError( ISection section );
        void Write( BinaryWriter stream );
    }
}
