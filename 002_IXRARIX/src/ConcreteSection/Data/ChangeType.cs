namespace IXRARIX.ConcreteSection.Data
{
    /// <summary>
    /// What a change message is about; each pane decides from it whether to refresh or rebuild.
    /// </summary>
    public enum ChangeType
    {
        None,
        Data,
        Project,
        Save,
        Criteria,
        Units,
        Selection,
        Window,
        ReportSettings,
        ReportCreated,
        ReportTables,
        ReportTableSelect,
        MeshingDone,
        AreaLoadsDone,
        AnalysisDone
    }
}
