using System.Collections.Generic;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    /// <summary>
    /// What Model.ImportDxf asks of the import dialog: it is told what the drawing holds, by
    /// layer, then the user chooses what to bring in, from which layers, in which units, where,
    /// and the area and bar that the new objects copy.
    /// </summary>
    public interface IDXFImportControl
    {
        /// <summary>
        /// The drawing's layers, and its totals of (points, lines, circles) and (polylines,
        /// ellipses, solids).
        /// </summary>
        void SetInitialCounts(List<DXFSupport.CadFileInformation> fileInformation, Point3D totalPointLineCircleCount, Point3D totalPolylineEllipseSolidCount);

        /// <summary>
        /// False when the user cancels.
        /// </summary>
        bool CollectInput();

        /// <summary>
        /// Points become reinforcing bars.
        /// </summary>
        bool ImportPointSupportsPoints { get; }

        /// <summary>
        /// Points become vertices.
        /// </summary>
        bool ImportVertices { get; }

        bool ImportSlabCircles { get; }

        bool ImportSlabEllipse { get; }

        bool ImportSlabPolylines { get; }

        bool ImportSlabSolids { get; }

        /// <summary>
        /// The layers to read; empty reads all.
        /// </summary>
        List<string> ImportLayers { get; }

        /// <summary>
        /// Straight pieces a full circle is drawn with.
        /// </summary>
        int ArcCircleSegments { get; }

        bool SwapYandZ { get; }

        /// <summary>
        /// Drawing lengths are divided by this to give model lengths.
        /// </summary>
        double UnitFactor { get; }

        /// <summary>
        /// Added to every imported point, in model units.
        /// </summary>
        IPoint3D InsertionPoint { get; }

        /// <summary>
        /// The area new areas copy (material, mesh), and whose name prefixes theirs.
        /// </summary>
        Area Slab { get; }

        /// <summary>
        /// New area names also carry the drawing layer's name.
        /// </summary>
        bool UserLayerNames { get; }

        /// <summary>
        /// The bar new bars copy.
        /// </summary>
        Reinforcement PointSupport { get; }
    }
}
