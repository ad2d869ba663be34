namespace IXRARIX.ConcreteSection.Controls
{
    /// <summary>
    /// Which view of the tabbed window frame is active: the model and result graphics, the
    /// interaction diagrams, the report, or none.
    /// </summary>
    public enum CSGraphicMode
    {
        None,
        Model,
        Results,
        ResultsDiagram,
        MomentXDiagram,
        MomentYDiagram,
        BendingDiagram,
        SurfaceDiagram,
        ReportView,
        SectionGeneratorView,
    }
}
