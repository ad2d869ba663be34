namespace IXRARIX.Data.Management
{
    /// <summary>
    /// The first stage of the project's work that a command changes. Undoing or redoing it keeps
    /// the work of the stages before it: a Reporting command keeps the mesh and all results, a
    /// Design command keeps the analysis, and Model or Analysis commands run the work again.
    /// </summary>
    public enum UndoRedoLevel
    {
        Model,
        Analysis,
        Design,
        Reporting
    }
}
