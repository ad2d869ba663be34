

namespace IXRARIX.Data.Report {
    /// <summary>
    /// Enumeration indicating the type of input used to 'seed' the Report.
    /// </summary>
    public enum ReportStatus {
        ///<summary>Default value signifying that data has not been entered yet.</summary>
        Unsaved,
        ///<summary>A report that is saved with a project.</summary>
        ProjectReport,
        /// <summary>A report saved as a Customer Style file.</summary>
        CustomerStyle, 
        /// <summary>The report is one of the IXRARIX default report types.</summary>
        IXRARIXStyle,
        /// <summary>The report is not part of a project and is the default 
        /// System Report.</summary>
        SystemReport,
    }

}
