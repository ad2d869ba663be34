using IXRARIX.Core.Units;

namespace IXRARIX.Data.Report
{
    /// <summary>
    /// Specifies the appearance of a column in table of the text report.
    /// </summary>
    public interface ITableColumn
    {
        /// <summary>
        /// Column header text.
        /// </summary>
        string Header { get; }

        string TipText { get; }

        string SubHeader { get; }

        /// <summary>
        /// Category of data which this column represents.
        /// </summary>
        ColumnType ColumnType { get; }

        /// <summary>
        /// Units system required to create physical representation.
        /// </summary>
        ETUnit UnitType { get; }

        /// <summary>
        /// Column is included by default when the table is created.
        /// </summary>
        bool IsDefaultColumn { get; }

        /// <summary>
        /// Generation can create columns with only the extreme values of
        /// the data.
        /// </summary>
        bool AllowsExtremes { get; }
        
        /// <summary>
        /// Creates the physical text representation for the column from
        /// its dimensionless value.
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        string PhysicalText(double value);
        #region Widths For Graphical Report

        /// <summary>
        /// Widths
        /// </summary>
        double TableFractionWidth { get; }
        /// <summary>
        /// TableFractionWidth is the column's share of the table width in the graphical report.
        /// </summary>
        Justification Justification { get; }

        #endregion
    }
}
