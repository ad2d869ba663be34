using System.Collections.Generic;
using System.IO;
using System.Linq;

using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.UI
{
    /// <summary>
    /// One labelled column line of the plan. A line in the X direction runs along X and is placed
    /// by its Y; a line in the Y direction runs along Y and is placed by its X.
    /// </summary>
    public class ColumnLineXY
    {
        public enum ETGridLineXYDir
        {
            X,
            Y
        }

        public ColumnLineXY(ETGridLineXYDir direction, string label, IPoint3D startPos, IPoint3D endPos, bool userModified)
        {
            Direction = direction;
            Label = label;
            StartPos = startPos;
            EndPos = endPos;
            UserModified = userModified;
        }

        public ETGridLineXYDir Direction { get; }

        public string Label { get; set; }

        public IPoint3D StartPos { get; set; }

        public IPoint3D EndPos { get; set; }

        /// <summary>
        /// Set for a line the user added, moved or renamed; only such lines are kept when the lines
        /// are worked out again from the model, and only they can be deleted.
        /// </summary>
        public bool UserModified { get; set; }

        public double X => StartPos.X;

        public double Y => StartPos.Y;

        /// <summary>
        /// The coordinate that places the line: Y for an X line, X for a Y line.
        /// </summary>
        public double Offset => Direction == ETGridLineXYDir.X ? Y : X;

        public ColumnLineXY clone() => new ColumnLineXY(Direction, Label, new Point3D(StartPos), new Point3D(EndPos), UserModified);

        /// <summary>
        /// A line needs a label that no other line has, and no other line of its direction may be
        /// at its place.
        /// </summary>
        public string IsValid(IEnumerable<ColumnLineXY> otherLines)
        {
            if (string.IsNullOrWhiteSpace(Label))
                return "A column line needs a label.";

            var others = otherLines.Where(l => !ReferenceEquals(l, this)).ToList();
            if (others.Any(l => l.Label == Label))
                return "Another column line already has the label " + Label + ".";

            if (others.Any(l => l.Direction == Direction && DoubleUtility.Equals(l.Offset, Offset)))
                return "Another column line is already at this place.";

            return null;
        }

        public void Write(BinaryWriter stream)
        {
            stream.Write((int)Direction);
            stream.Write(Label ?? string.Empty);
            stream.Write(UserModified);
            new Point3D(StartPos).Write(stream);
            new Point3D(EndPos).Write(stream);
        }

        public static ColumnLineXY Read(BinaryReader stream)
        {
            var direction = (ETGridLineXYDir)stream.ReadInt32();
            var label = stream.ReadString();
            var userModified = stream.ReadBoolean();
            var start = new Point3D();
            start.Read(stream);
            var end = new Point3D();
            end.Read(stream);
            return new ColumnLineXY(direction, label, start, end, userModified);
        }
    }
}
