using IXRARIX.Core.Units;

namespace IXRARIX.Data.Report
{
    /// <summary>
    /// One column of a report table. A physical column writes its numbers in the current display
    /// unit of its unit type and names that unit in its sub-header; a text column writes numbers
    /// plainly.
    /// </summary>
    public class TableColumn : ITableColumn
    {
        public TableColumn(string header, ColumnType columnType, ETUnit unitType, bool isDefaultColumn, bool allowsExtremes)
        {
            Header = header;
            ColumnType = columnType;
            UnitType = unitType;
            IsDefaultColumn = isDefaultColumn;
            AllowsExtremes = allowsExtremes;
            Justification = (Justification)(columnType == ColumnType.Physical ? BaseTextReport.ColumnJustificationPhysical : BaseTextReport.ColumnJustificationText).CurrentOption;
        }

        public string Header { get; }

        public string TipText => Header;

        /// <summary>
        /// The current display unit of a physical column (empty for unitless ones); empty for a
        /// text column.
        /// </summary>
        public string SubHeader => ColumnType == ColumnType.Physical ? Unit.showUnit(UnitType) : "";

        public ColumnType ColumnType { get; }

        public ETUnit UnitType { get; }

        public bool IsDefaultColumn { get; }

        public bool AllowsExtremes { get; }

        /// <summary>
        /// The value in the current display unit, without the unit; NaN, a value with no meaning
        /// for the row, is written "N.A.".
        /// </summary>
        public string PhysicalText(double value)
        {
            if (double.IsNaN(value))
                return "N.A.";

            var unit = ColumnType == ColumnType.Physical ? UnitType : ETUnit.UNITLESS_UNIT;
            return Unit.show(unit, value, ETUnitFormat.NICE_UNIT, -1, ETShowUnit.NO_UNIT);
        }

        /// <summary>
        /// The header as text: "Axial (kip)" for a physical column with a unit, else the header.
        /// </summary>
        public string HeaderWithUnit => string.IsNullOrEmpty(SubHeader) ? Header : Header + " (" + SubHeader + ")";

        /// <summary>
        /// Share of the table width in the graphical report; 0 until set, meaning an even share.
        /// </summary>
        public double TableFractionWidth { get; set; }

        public Justification Justification { get; set; }
    }
}
