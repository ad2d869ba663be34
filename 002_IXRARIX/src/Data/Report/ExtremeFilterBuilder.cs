using System.ComponentModel;

namespace IXRARIX.Data.Report
{
    /// <summary>
    /// Editable copy of a table's extreme filter, for the report settings panel: a part of the
    /// panel's object, so its row shows with the selected table's settings. A change is raised for
    /// the panel to hand on as the table's new filter.
    /// </summary>
    public class ExtremeFilterBuilder : UIObject
    {
        private bool mExtremesOnly;

        public ExtremeFilterBuilder(ExtremeFilter filter)
        {
            mExtremesOnly = filter.ExtremesOnly;
        }

        [Category("Selected Table")]
        [DisplayName("Extremes Only")]
        [Description("Show only the rows that hold a column's highest or lowest value.")]
        public bool ExtremesOnly
        {
            get => mExtremesOnly;
            set
            {
                mExtremesOnly = value;
                OnPropertyChanged(nameof(ExtremesOnly));
            }
        }

        public ExtremeFilter Build() => new ExtremeFilter(mExtremesOnly);
    }
}
