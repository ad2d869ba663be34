using System;

namespace IXRARIX.ConcreteSection.Management
{
    /// <summary>
    /// The pixel sizes of drawn objects (vertices, bars, arrows, axes...) for the graphic size the
    /// user prefers. Read by the visuals when preferences change.
    /// </summary>
    public static class GraphicSizes
    {
        /// <summary>
        /// Scale of each graphic size, by position: Small, Normal, Large.
        /// </summary>
        private static readonly double[] sScales = { 0.75, 1.0, 1.5 };

        public static int AdornerSize { get; private set; }
        public static int ColumnLineFontSize { get; private set; }
        public static int ColumnLineThickness { get; private set; }
        public static int GlobalAxisLength { get; private set; }
        public static int GlobalAxisThickness { get; private set; }
        public static int LoadArrowLength { get; private set; }
        public static int LoadArrowThickness { get; private set; }
        public static int LoadPointLoadLength { get; private set; }
        public static int LoadPointLoadThickness { get; private set; }
        public static int MeshSupportSize { get; private set; }
        public static int MeshSupportThickness { get; private set; }
        public static int PlateThickness { get; private set; }
        public static int ReinforcementThickness { get; private set; }
        public static int VertexRadius { get; private set; }

        /// <summary>
        /// Sets every size from its Normal size scaled for the given size, one of
        /// Preferences.Sizes (Small, Normal, Large), taken by its position.
        /// </summary>
        public static void SetupSizes(Enum size)
        {
            double scale = sScales[Convert.ToInt32(size)];
            int Scaled(int normal) => Math.Max(1, (int)Math.Round(normal * scale));

            AdornerSize = Scaled(8);
            ColumnLineFontSize = Scaled(12);
            ColumnLineThickness = Scaled(2);
            GlobalAxisLength = Scaled(50);
            GlobalAxisThickness = Scaled(2);
            LoadArrowLength = Scaled(30);
            LoadArrowThickness = Scaled(2);
            LoadPointLoadLength = Scaled(40);
            LoadPointLoadThickness = Scaled(3);
            MeshSupportSize = Scaled(10);
            MeshSupportThickness = Scaled(2);
            PlateThickness = Scaled(1);
            ReinforcementThickness = Scaled(2);
            VertexRadius = Scaled(4);
        }
    }
}
