/*
 * Column extreme tracker that follows only the largest value. It keeps the minimum equal to the
 * maximum and reports High for values at that peak and None for all others.
 */
#region

using System;
using IXRARIX.Core.Utility;

#endregion

namespace IXRARIX.Data.Report {
    #region

    #endregion

    public class UnityExtremes : ColumnExtremes {
        #region Private Fields

        private static readonly Func<ColumnExtremes> FactoryVariable = () => new UnityExtremes();

        #endregion

        #region Public Properties

        public static Func<ColumnExtremes> Factory { get { return UnityExtremes.FactoryVariable; } }

        #endregion

        #region Public Methods

        public override void SetIfExtreme( TableRow r, double value ) {
            // This is set before the comparison, so a value of 0 or below still turns on
            // IsExtreme, even though the bounds, which start at 0, stay unchanged.
            HasNonzeroExtremes = true;

            if ( value > ExtremeMax ) {
                // The minimum row and value are overwritten with the new maximum, so in this class
                // ExtremeMin always equals ExtremeMax.
                MinRow = MaxRow = r;
                ExtremeMin = ExtremeMax = value;
            }
        }

        public override ExtremeType IsExtreme( double value ) {
            if ( HasNonzeroExtremes ) {
                if ( value >= ExtremeMax - ExtremeTolerance ) {
                    return ExtremeType.High;
                }
            }

            return ExtremeType.None;
        }

        #endregion
    }
}
