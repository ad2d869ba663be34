namespace IXRARIX.ConcreteSection.Data.Structure
{
    /// <summary>
    /// What Model.ExportDxf asks of the export dialog: it is told the counts of bars, vertices and
    /// areas (all and selected), then the user chooses what to write, on which layers, in which
    /// units and whether Y and Z swap.
    /// </summary>
    public interface IDXFExportControl
    {
        void SetInitialCounts(int loadPoints, int rebars, int vertices, int beams, int linrSupports, int areas,
                              int selLoadPoints, int selRebars, int selVertices, int selBeams, int seLineSupports, int selAreas);

        /// <summary>
        /// False when the user cancels.
        /// </summary>
        bool CollectInput();

        bool UseSelectedItems { get; }

        bool ExportReinforcement { get; }

        bool ExportVertices { get; }

        bool ExportAreas { get; }

        /// <summary>
        /// The layer the bars are written on.
        /// </summary>
        string LoadPointLayer { get; }

        string VertexLayer { get; }

        string AreaLayer { get; }

        /// <summary>
        /// Model lengths are divided by this to give drawing units.
        /// </summary>
        double UnitFactor { get; }

        bool SwapYandZ { get; }
    }
}
