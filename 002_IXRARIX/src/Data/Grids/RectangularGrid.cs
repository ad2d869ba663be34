using System.IO;

namespace IXRARIX.Data.Grids
{
    /// <summary>
    /// A drawing grid of lines at equal spacings in X and Y, centred on the origin: DivisionsX
    /// spacings each side in X and DivisionsY each side in Y. Unchangeable; a changed grid is
    /// made with a RectangularGridBuilder.
    /// </summary>
    public class RectangularGrid
    {
        public RectangularGrid(string name, bool isVisible, double spacingX, double spacingY, int divisionsX, int divisionsY)
        {
            Name = name;
            IsVisible = isVisible;
            SpacingX = spacingX;
            SpacingY = spacingY;
            DivisionsX = divisionsX;
            DivisionsY = divisionsY;
        }

        public string Name { get; }

        public bool IsVisible { get; }

        public double SpacingX { get; }

        public double SpacingY { get; }

        public int DivisionsX { get; }

        public int DivisionsY { get; }

        /// <summary>
        /// Half the grid's extent in X.
        /// </summary>
        public double HalfWidth => SpacingX * DivisionsX;

        /// <summary>
        /// Half the grid's extent in Y.
        /// </summary>
        public double HalfHeight => SpacingY * DivisionsY;

        public void Write(BinaryWriter stream)
        {
            stream.Write(Name ?? "");
            stream.Write(IsVisible);
            stream.Write(SpacingX);
            stream.Write(SpacingY);
            stream.Write(DivisionsX);
            stream.Write(DivisionsY);
        }

        public static RectangularGrid Read(BinaryReader stream)
        {
            return new RectangularGrid(stream.ReadString(), stream.ReadBoolean(), stream.ReadDouble(), stream.ReadDouble(),
                                       stream.ReadInt32(), stream.ReadInt32());
        }
    }
}
