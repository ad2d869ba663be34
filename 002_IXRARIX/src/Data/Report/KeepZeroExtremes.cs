/*
 * Column extreme tracker that treats zero as an ordinary value: a zero can set either bound, marks
 * the tracker as populated, and can be reported as High or Low. The static Factory returns a
 * delegate that builds a new tracker on each call.
 */
#region

using System;
using IXRARIX.Core.Utility;

#endregion

namespace IXRARIX.Data.Report {
    #region

    #endregion

    public class KeepZeroExtremes : ColumnExtremes {
        #region Static Fields

        private static readonly Func<ColumnExtremes> FactoryVariable = () => new KeepZeroExtremes();

        #endregion

        #region Public Properties

        public static Func<ColumnExtremes> Factory { get { return KeepZeroExtremes.FactoryVariable; } }

        #endregion

        #region Public Methods

        public override void SetIfExtreme( TableRow r, double value ) {
            if ( value > ExtremeMax ) {
                MaxRow = r;
                ExtremeMax = value;
            }

            if ( value < ExtremeMin ) {
                MinRow = r;
                ExtremeMin = value;
            }

            // This is set even when the value is 0 or moved no bound, so IsExtreme starts
            // classifying after the first value of any kind.
            HasNonzeroExtremes = true;
        }

        /// <summary>
        /// With -2 and 0 fed in, IsExtreme(0) returns High because 0 &gt;= 0 - 0.0001, while
        /// IsExtreme(-2) returns Low.
        /// </summary>
        public override ExtremeType IsExtreme( double value ) {
            if ( HasNonzeroExtremes ) {
                if ( value >= ExtremeMax - ExtremeTolerance ) {
                    return ExtremeType.High;
                }

                if ( value <= ExtremeMin + ExtremeTolerance ) {
                    return ExtremeType.Low;
                }
            }

            return ExtremeType.None;
        }

        #endregion
    }
}
