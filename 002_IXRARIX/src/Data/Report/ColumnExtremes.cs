/*
 * Tracks the lowest and highest nonzero values seen in a report column, with the rows that hold
 * them, and then classifies values as High, Low or None against those bounds. Callers feed values
 * through SetIfExtreme first and query IsExtreme afterwards. Subclasses override both methods to
 * change how zeros and minimums are handled.
 */
#region

using IXRARIX.Core.Utility;

#endregion

namespace IXRARIX.Data.Report {
    #region

    #endregion

    public class ColumnExtremes {
        #region Constants

        /// <summary>
        /// Slack used by IsExtreme so that values near a bound still count as extreme; with
        /// ExtremeMax 5, the value 4.99995 is High.
        /// </summary>
        protected const double ExtremeTolerance = 0.0001;

        #endregion

        #region Properties

        public TableRow MinRow { get; protected set; }

        public double ExtremeMin { get; protected set; }

        public TableRow MaxRow { get; protected set; }

        public double ExtremeMax { get; protected set; }

        public bool HasNonzeroExtremes { get; protected set; }

        #endregion

        #region Public Methods

        /// <summary>
        /// Both bounds start at 0, so a column of only positive values keeps ExtremeMin at 0 and
        /// MinRow null; feeding 3 and then 5 gives ExtremeMax 5, with MaxRow set to the row of 5.
        /// </summary>
        public virtual void SetIfExtreme( TableRow r, double value ) {
            if ( DoubleUtility.IsZero( value ) ) {
                return;
            }

            if ( value < ExtremeMin ) {
                MinRow = r;
                ExtremeMin = value;
            }

            if ( value > ExtremeMax ) {
                MaxRow = r;
                ExtremeMax = value;
            }

            HasNonzeroExtremes = true;
        }

        public virtual ExtremeType IsExtreme( double value ) {
            if ( HasNonzeroExtremes && DoubleUtility.NotZero( value ) ) {
                // High is tested first, so a value within the tolerance of both bounds is reported
                // as High.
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
