using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.UI
{
    /// <summary>
    /// The column lines of the plan. A line in the Y direction is put through every distinct X of
    /// the model's vertices (labelled 1, 2, 3 ... from the left) and a line in the X direction
    /// through every distinct Y (labelled A, B, C ... from the bottom); the user can add, move,
    /// rename and delete lines, and those lines stay when the others are worked out again. Every
    /// line spans the model with a margin of a tenth of its size.
    /// </summary>
    public class ColumnLines : BaseData
    {
        const int CurrentVersion = 20250701;

        private readonly List<ColumnLineXY> mLines = new List<ColumnLineXY>();
        private (double MinX, double MinY, double MaxX, double MaxY)? mExtents;

        /// <summary>
        /// Makes the visual of the column lines; set by the graphics.
        /// </summary>
        public static Action<ColumnLines> GraphicsFactory;

        public ColumnLines() :
            base("Column Lines")
        {
        }

        public ColumnLines(List<IPoint3D> vertices, List<IPoint3D> reinforcement, List<ILine3D> lines) :
            this()
        {
            UpdateGridLines(vertices, reinforcement, lines);
        }

        /// <summary>
        /// A copy with copies of the lines; the copy of the selected line is selected.
        /// </summary>
        public ColumnLines(ColumnLines toCopy) :
            base(toCopy)
        {
            foreach (var line in toCopy.mLines)
            {
                var copy = line.clone();
                mLines.Add(copy);
                if (ReferenceEquals(line, toCopy.SelectedGridLine))
                    SelectedGridLine = copy;
            }
            mExtents = toCopy.mExtents;
        }

        /// <summary>
        /// A copy of the list of lines.
        /// </summary>
        public List<ColumnLineXY> GridLines => new List<ColumnLineXY>(mLines);

        /// <summary>
        /// The line the user picked in the view, or null.
        /// </summary>
        public ColumnLineXY SelectedGridLine { get; set; }

        public bool GridLineSelected => SelectedGridLine != null;

        public void DeleteSelectedGridLine()
        {
            mLines.Remove(SelectedGridLine);
            SelectedGridLine = null;
        }

        /// <summary>
        /// Adds a user line placed at dist: the Y for a line in the X direction, the X for one in
        /// the Y direction.
        /// </summary>
        public void AddGridLineAt(double dist, ColumnLineXY.ETGridLineXYDir direction, string label)
        {
            Span(AddLine(dist, direction, label, true));
        }

        private ColumnLineXY AddLine(double dist, ColumnLineXY.ETGridLineXYDir direction, string label, bool userModified)
        {
            var line = direction == ColumnLineXY.ETGridLineXYDir.X
                ? new ColumnLineXY(direction, label, new Point3D(0, dist), new Point3D(0, dist), userModified)
                : new ColumnLineXY(direction, label, new Point3D(dist, 0), new Point3D(dist, 0), userModified);
            mLines.Add(line);
            return line;
        }

        /// <summary>
        /// Works the lines out again from the vertices; the reinforcement and the lines only widen
        /// the extent the lines span. The user's lines stay.
        /// </summary>
        public void UpdateGridLines(IEnumerable<IPoint3D> vertices, IEnumerable<IPoint3D> reinforcement, IEnumerable<ILine3D> lines)
        {
            var verts = vertices.ToList();
            var all = verts.Concat(reinforcement).Concat(lines.SelectMany(l => new IPoint3D[] { l.StartPoint, l.EndPoint })).ToList();
            mExtents = all.Count == 0 ? null : (all.Min(p => p.X), all.Min(p => p.Y), all.Max(p => p.X), all.Max(p => p.Y));

            var kept = mLines.Where(l => l.UserModified).ToList();
            if (SelectedGridLine != null && !kept.Contains(SelectedGridLine))
                SelectedGridLine = null;
            mLines.Clear();
            mLines.AddRange(kept);

            AddAutomaticLines(ColumnLineXY.ETGridLineXYDir.Y, verts.Select(v => v.X));
            AddAutomaticLines(ColumnLineXY.ETGridLineXYDir.X, verts.Select(v => v.Y));

            mLines.ForEach(Span);
        }

        private void AddAutomaticLines(ColumnLineXY.ETGridLineXYDir direction, IEnumerable<double> places)
        {
            foreach (var place in places.OrderBy(p => p).Distinct(DoubleUtility.EqualityComparer).ToList())
            {
                if (mLines.Any(l => l.Direction == direction && DoubleUtility.Equals(l.Offset, place)))
                    continue;
                AddLine(place, direction, NextLabel(direction), false);
            }
        }

        /// <summary>
        /// The first label no line has, of the kind a line in the direction takes: 1, 2, 3 ... for
        /// lines in Y, A, B, C ... for lines in X.
        /// </summary>
        public string NextLabel(ColumnLineXY.ETGridLineXYDir direction) => NextLabel(direction, mLines.Select(l => l.Label));

        /// <summary>
        /// The same, for lines not yet added as well: the labels taken are given.
        /// </summary>
        public static string NextLabel(ColumnLineXY.ETGridLineXYDir direction, IEnumerable<string> taken)
        {
            var used = new HashSet<string>(taken);
            for (int i = 0; ; i++)
            {
                string label = direction == ColumnLineXY.ETGridLineXYDir.Y ? (i + 1).ToString() : Letters(i);
                if (!used.Contains(label))
                    return label;
            }
        }

        /// <summary>
        /// A, B ... Z, AA, AB ...
        /// </summary>
        private static string Letters(int index)
        {
            string text = string.Empty;
            for (int i = index + 1; i > 0; i = (i - 1) / 26)
                text = (char)('A' + (i - 1) % 26) + text;
            return text;
        }

        private void Span(ColumnLineXY line)
        {
            if (mExtents is not { } e)
                return;
            double margin = 0.1 * Math.Max(e.MaxX - e.MinX, e.MaxY - e.MinY);
            if (line.Direction == ColumnLineXY.ETGridLineXYDir.X)
            {
                line.StartPos = new Point3D(e.MinX - margin, line.Y);
                line.EndPos = new Point3D(e.MaxX + margin, line.Y);
            }
            else
            {
                line.StartPos = new Point3D(line.X, e.MinY - margin);
                line.EndPos = new Point3D(line.X, e.MaxY + margin);
            }
        }

        /// <summary>
        /// The first problem of any line with the others, or null.
        /// </summary>
        public string Check() => mLines.Select(l => l.IsValid(mLines)).FirstOrDefault(e => e != null);

        public override string IsValid() => Check();

        public override void PrivateProjectAssignment(IBaseData idata)
        {
            var lines = idata as ColumnLines;
            base.PrivateProjectAssignment(lines);
            mLines.Clear();
            mLines.AddRange(lines.mLines.Select(l => l.clone()));
            mExtents = lines.mExtents;
            SelectedGridLine = null;
        }

        public override void Write(BinaryWriter stream)
        {
            stream.Write(CurrentVersion);
            base.Write(stream);
            stream.Write(mLines.Count);
            foreach (var line in mLines)
                line.Write(stream);
            stream.Write(CurrentVersion);
        }

        public override void Read(BinaryReader stream, IReadReference project)
        {
            int version = ReadFile.CheckVersion(stream, "ColumnLines", CurrentVersion);
            base.Read(stream, project);
            mLines.Clear();
            SelectedGridLine = null;
            int count = stream.ReadInt32();
            for (int i = 0; i < count; i++)
                mLines.Add(ColumnLineXY.Read(stream));
            ReadFile.DoubleCheckVersion(stream, version);
        }

        protected override void CreateVisual()
        {
            GraphicsFactory?.Invoke(this);
        }
    }
}
