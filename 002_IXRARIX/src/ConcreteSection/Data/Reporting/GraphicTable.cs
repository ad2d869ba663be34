/*
 * Abstract base for report tables that hold a picture rather than rows. Each one sits in the
 * Graphic group with column headers hidden, and clearing its rows also drops its bitmap.
 */
using System;
using System.Drawing;
using IXRARIX.Core.Utility;
using IXRARIX.Data;
using IXRARIX.Data.Report;

namespace IXRARIX.ConcreteSection.Data.Reporting
{
    public abstract class GraphicTable : BaseReportTable
    {
        public Bitmap Bitmap { get; set; }

        protected GraphicTable(string title) : base(title, TableGroup.Graphic, false)
        {
            Bitmap = null;

            ResetTableDefaults();

            ShowColumnHeaders = false;
        }

        public override Type DataType => typeof(IReadOnlyProject);

        protected override bool GenerateTable(IProgramTextReport report, bool testOnly)
        {
            return IsAvailableForProject(report.Project);
        }

        public override bool WouldGenerateRows(ITextReport report)
        {
            // The cast throws InvalidCastException for any report that is not an
            // IProgramTextReport.
            return IsAvailableForProject(((IProgramTextReport)report).Project);
        }

        public override void ClearRows()
        {
            base.ClearRows();

            Bitmap = null;
        }
    }
}
