/*
 * Writes drawings as ASCII DXF text and reads ASCII DXF drawings back into points, lines and
 * polygons. Writing builds the whole file in a StringBuilder through Pair, which appends two lines
 * per group code and value, and then saves it in one step. Reading runs in stages: ReadPairs turns
 * the file into code/value pairs, ReadEntities and Finish group them into Entity records, and
 * GetCadFileCounts or GetCadObjects consumes those records. The class keeps no fields, so every
 * call stands alone and the shared Instance carries no state between calls.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// Writes and reads drawings in the ASCII DXF format: group-code / value pairs, two lines each.
    /// The writer puts a HEADER, a LAYER table and the ENTITIES section in the R12 form (POINT,
    /// LINE, CIRCLE, closed POLYLINE). The reader takes the ENTITIES section of any version: POINT,
    /// LINE, CIRCLE, ELLIPSE (whole or part), LWPOLYLINE and POLYLINE (bulges become arc segments) and
    /// SOLID, each with its layer. DWG is a closed binary format and can't be read here.
    /// </summary>
    public class DXFSupport
    {
        public static DXFSupport Instance { get; } = new DXFSupport();

        /// <summary>
        /// What one layer of a drawing holds, by kind of entity.
        /// </summary>
        public class CadFileInformation
        {
            public string Layer { get; set; }
            public int Points { get; set; }
            public int Lines { get; set; }
            public int Circles { get; set; }
            public int Ellipses { get; set; }
            public int Polylines { get; set; }
            public int Solids { get; set; }
        }

        /// <summary>
        /// Used when the caller asks for fewer than three pieces per full turn; with 24, a quarter
        /// arc becomes 6 pieces.
        /// </summary>
        private const int DefaultArcSegments = 24;

        #region Writing

        /// <summary>
        /// Writes the given objects, each group on its layer. Circles are (radius, centre) and go on
        /// the polygon layer.
        /// </summary>
        public void WriteCADFile(string filePath,
            IEnumerable<IPoint3D> pointSupports, string pointSupportLayer,
            IEnumerable<IPoint3D> vertices, string vertexLayer,
            IEnumerable<IPoint3D> loadPoints, string loadPointLayer,
            IEnumerable<ILine3D> beams, string beamLayer,
            IEnumerable<ILine3D> lineSupports, string lineSupportLayer,
            IEnumerable<IPolygon3D> polygons, string polygonLayer,
            IEnumerable<Tuple<double, IPoint3D>> circles)
        {
            // Nothing reaches the disk until File.WriteAllText at the end, so an exception while
            // building the text leaves no file behind.
            var text = new StringBuilder();
            // Names pass through LayerName before Distinct, so "Beams" and " Beams " give one
            // LAYER record and any null or blank name gives layer "0". Distinct compares
            // case-sensitively, so "Beams" and "beams" stay apart.
            var layers = new[] { pointSupportLayer, vertexLayer, loadPointLayer, beamLayer, lineSupportLayer, polygonLayer }
                .Select(LayerName).Distinct().ToList();

            // A HEADER holding only $ACADVER AC1009 declares the R12 version that the entity forms
            // below follow.
            Pair(text, 0, "SECTION");
            Pair(text, 2, "HEADER");
            Pair(text, 9, "$ACADVER");
            Pair(text, 1, "AC1009");
            Pair(text, 0, "ENDSEC");

            Pair(text, 0, "SECTION");
            Pair(text, 2, "TABLES");
            // The layers' line type is defined first, so strict readers find it.
            Pair(text, 0, "TABLE");
            Pair(text, 2, "LTYPE");
            Pair(text, 70, "1");
            Pair(text, 0, "LTYPE");
            Pair(text, 2, "CONTINUOUS");
            Pair(text, 70, "0");
            Pair(text, 3, "Solid line");
            Pair(text, 72, "65");
            Pair(text, 73, "0");
            Pair(text, 40, "0.0");
            Pair(text, 0, "ENDTAB");
            Pair(text, 0, "TABLE");
            Pair(text, 2, "LAYER");
            // Group 70 of a TABLE is its entry count, and it matches the loop below because each
            // distinct name gets exactly one LAYER record.
            Pair(text, 70, layers.Count.ToString(CultureInfo.InvariantCulture));
            foreach (string layer in layers)
            {
                Pair(text, 0, "LAYER");
                Pair(text, 2, layer);
                Pair(text, 70, "0");
                // Colour number 7 and the CONTINUOUS line type, which the LTYPE table above
                // defines.
                Pair(text, 62, "7");
                Pair(text, 6, "CONTINUOUS");
            }
            Pair(text, 0, "ENDTAB");
            Pair(text, 0, "ENDSEC");

            Pair(text, 0, "SECTION");
            Pair(text, 2, "ENTITIES");
            WritePoints(text, pointSupports, pointSupportLayer);
            WritePoints(text, vertices, vertexLayer);
            WritePoints(text, loadPoints, loadPointLayer);
            WriteLines(text, beams, beamLayer);
            WriteLines(text, lineSupports, lineSupportLayer);
            // Null collections are written as empty here, for circles and in WritePoints and
            // WriteLines.
            foreach (IPolygon3D polygon in polygons ?? Enumerable.Empty<IPolygon3D>())
            {
                Pair(text, 0, "POLYLINE");
                Pair(text, 8, LayerName(polygonLayer));
                // Code 66 set to 1 tells readers that VERTEX entities follow. Flag 70 set to 1
                // marks the polyline closed, so readers join the last corner back to the first.
                Pair(text, 66, "1");
                Coordinates(text, 0, new Point3D());
                Pair(text, 70, "1");
                foreach (IPoint3D corner in polygon.CornerPoints)
                {
                    Pair(text, 0, "VERTEX");
                    Pair(text, 8, LayerName(polygonLayer));
                    Coordinates(text, 0, corner);
                }
                // SEQEND ends the run of vertices; the reader's Finish uses it to stop attaching
                // VERTEX entities to this polyline.
                Pair(text, 0, "SEQEND");
                Pair(text, 8, LayerName(polygonLayer));
            }
            foreach (var circle in circles ?? Enumerable.Empty<Tuple<double, IPoint3D>>())
            {
                // Circles share the polygon layer. Group 40 holds the radius, taken from Item1 of
                // each tuple.
                Pair(text, 0, "CIRCLE");
                Pair(text, 8, LayerName(polygonLayer));
                Coordinates(text, 0, circle.Item2);
                Pair(text, 40, Number(circle.Item1));
            }
            Pair(text, 0, "ENDSEC");
            Pair(text, 0, "EOF");

            // With Encoding.ASCII, any character outside ASCII, such as one in a layer name, is
            // written as '?'.
            File.WriteAllText(filePath, text.ToString(), Encoding.ASCII);
        }

        private static void WritePoints(StringBuilder text, IEnumerable<IPoint3D> points, string layer)
        {
            foreach (IPoint3D pt in points ?? Enumerable.Empty<IPoint3D>())
            {
                Pair(text, 0, "POINT");
                Pair(text, 8, LayerName(layer));
                Coordinates(text, 0, pt);
            }
        }

        private static void WriteLines(StringBuilder text, IEnumerable<ILine3D> lines, string layer)
        {
            foreach (ILine3D line in lines ?? Enumerable.Empty<ILine3D>())
            {
                Pair(text, 0, "LINE");
                Pair(text, 8, LayerName(layer));
                Coordinates(text, 0, line.StartPoint);
                Coordinates(text, 1, line.EndPoint);
            }
        }

        /// <summary>
        /// A blank name falls back to "0", the DXF default layer, which is also the layer the
        /// reader assumes when an entity names none.
        /// </summary>
        private static string LayerName(string layer) => string.IsNullOrWhiteSpace(layer) ? "0" : layer.Trim();

        private static void Coordinates(StringBuilder text, int index, IPoint3D pt)
        {
            Pair(text, 10 + index, Number(pt.X));
            Pair(text, 20 + index, Number(pt.Y));
            Pair(text, 30 + index, Number(pt.Z));
        }

        /// <summary>
        /// The round-trip "R" format in the invariant culture always writes '.' as the decimal
        /// point and gives back the same double when parsed.
        /// </summary>
        private static string Number(double value) => value.ToString("R", CultureInfo.InvariantCulture);

        private static void Pair(StringBuilder text, int code, string value)
        {
            // The code is right-aligned in three characters, so 8 becomes "  8", and code and
            // value each end in CRLF. The reader trims both lines, so the padding makes no
            // difference on import.
            text.Append(code.ToString(CultureInfo.InvariantCulture).PadLeft(3)).Append("\r\n").Append(value).Append("\r\n");
        }

        #endregion

        #region Reading

        /// <summary>
        /// Counts the entities of the drawing by layer, for the import dialog. The totals are
        /// (points, lines, circles) and (polylines, ellipses, solids).
        /// </summary>
        public void GetCadFileCounts(string filePath, out List<CadFileInformation> fileInformation,
            out Point3D totalPointLineCircleCount, out Point3D totalPolylineEllipseSolidCount)
        {
            // Layers are keyed by their exact name as read, so names differing only in case count
            // apart, although the final order ignores case.
            var layers = new Dictionary<string, CadFileInformation>();
            foreach (Entity entity in ReadEntities(filePath))
            {
                if (!layers.TryGetValue(entity.Layer, out CadFileInformation info))
                {
                    info = new CadFileInformation { Layer = entity.Layer };
                    layers.Add(entity.Layer, info);
                }
                // A layer entry is created before this switch, so a layer holding only other
                // types, such as TEXT or ARC, still appears in the list with all counts zero.
                switch (entity.Type)
                {
                    case "POINT": info.Points++; break;
                    case "LINE": info.Lines++; break;
                    case "CIRCLE": info.Circles++; break;
                    case "ELLIPSE": info.Ellipses++; break;
                    case "LWPOLYLINE":
                    case "POLYLINE": info.Polylines++; break;
                    case "SOLID": info.Solids++; break;
                }
            }
            fileInformation = layers.Values.OrderBy(l => l.Layer, StringComparer.OrdinalIgnoreCase).ToList();
            // Point3D serves only as a triple of counts here: X is points, Y is lines and Z is
            // circles, and the second triple is polylines, ellipses and solids.
            totalPointLineCircleCount = new Point3D(fileInformation.Sum(l => l.Points), fileInformation.Sum(l => l.Lines),
                fileInformation.Sum(l => l.Circles));
            totalPolylineEllipseSolidCount = new Point3D(fileInformation.Sum(l => l.Polylines), fileInformation.Sum(l => l.Ellipses),
                fileInformation.Sum(l => l.Solids));
        }

        /// <summary>
        /// Reads the drawing's objects, each with its layer. A list is filled only when its flag is
        /// set: every POINT goes to each point list asked for, every LINE to each line list; circles,
        /// ellipses, polylines and solids become polygons, arcs in arcCircleSegments pieces a full
        /// turn. Only the layers named in importLayers are read; null or empty reads all.
        /// </summary>
        public void GetCadObjects(string filePath,
            bool importLoadPoints, out List<Tuple<Point3D, string>> loadPoints,
            bool importPointSupports, out List<Tuple<Point3D, string>> pointSupports,
            bool importVertices, out List<Tuple<Point3D, string>> vertices,
            bool importRebarLines, out List<Tuple<Line3D, string>> rebarLines,
            bool importBeams, out List<Tuple<Line3D, string>> beams,
            bool importLineSupports, out List<Tuple<Line3D, string>> lineSupports,
            bool importWalls, out List<Tuple<Line3D, string>> walls,
            bool importCircles, out List<Tuple<Polygon3D, string>> circles,
            bool importEllipses, out List<Tuple<Polygon3D, string>> ellipses,
            bool importPolylines, out List<Tuple<Polygon3D, string>> polylines,
            bool importSolids, out List<Tuple<Polygon3D, string>> solids,
            ICollection<string> importLayers, int arcCircleSegments)
        {
            loadPoints = new List<Tuple<Point3D, string>>();
            pointSupports = new List<Tuple<Point3D, string>>();
            vertices = new List<Tuple<Point3D, string>>();
            rebarLines = new List<Tuple<Line3D, string>>();
            beams = new List<Tuple<Line3D, string>>();
            lineSupports = new List<Tuple<Line3D, string>>();
            walls = new List<Tuple<Line3D, string>>();
            circles = new List<Tuple<Polygon3D, string>>();
            ellipses = new List<Tuple<Polygon3D, string>>();
            polylines = new List<Tuple<Polygon3D, string>>();
            solids = new List<Tuple<Polygon3D, string>>();

            // Any value below 3, including zero or a negative number, gives DefaultArcSegments.
            int segments = arcCircleSegments >= 3 ? arcCircleSegments : DefaultArcSegments;
            // Unrequested lists sit in these arrays as null and are skipped. A POINT therefore
            // goes into every requested point list, each getting its own Point3D; for example,
            // with load points and vertices both asked for, the same location appears in both.
            var points = new[] { importLoadPoints ? loadPoints : null, importPointSupports ? pointSupports : null, importVertices ? vertices : null };
            var lines = new[] { importRebarLines ? rebarLines : null, importBeams ? beams : null, importLineSupports ? lineSupports : null, importWalls ? walls : null };

            foreach (Entity entity in ReadEntities(filePath))
            {
                // The filter matches layer names exactly as the collection's Contains compares
                // them. A null or empty collection lets every layer through.
                if (importLayers != null && importLayers.Count > 0 && !importLayers.Contains(entity.Layer))
                {
                    continue;
                }
                switch (entity.Type)
                {
                    case "POINT":
                        foreach (var list in points.Where(l => l != null))
                            list.Add(Tuple.Create(entity.Point(0), entity.Layer));
                        break;
                    case "LINE":
                        foreach (var list in lines.Where(l => l != null))
                            list.Add(Tuple.Create(new Line3D(entity.Point(0), entity.Point(1)), entity.Layer));
                        break;
                    case "CIRCLE":
                        if (importCircles)
                            circles.Add(Tuple.Create(new Polygon3D(entity.Number(40), segments, entity.Point(0)), entity.Layer));
                        break;
                    case "ELLIPSE":
                        if (importEllipses)
                            AddPolygon(ellipses, EllipseCorners(entity, segments), entity.Layer);
                        break;
                    case "LWPOLYLINE":
                    case "POLYLINE":
                        if (importPolylines)
                            AddPolygon(polylines, PolylineCorners(entity, segments), entity.Layer);
                        break;
                    case "SOLID":
                        if (importSolids)
                        {
                            // A SOLID lists its corners in zig-zag order: 1, 2, 4, 3 go round it.
                            var corners = new List<Point3D> { entity.Point(0), entity.Point(1), entity.Point(3), entity.Point(2) };
                            // A three-cornered SOLID repeats its third corner as its fourth. After
                            // the reorder that duplicate sits next to the third corner, so A, B,
                            // C, C becomes the triangle A, B, C.
                            if (corners[2].IsSameLocation(corners[3]))
                                corners.RemoveAt(2);
                            AddPolygon(solids, corners, entity.Layer);
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// The finished polygon is kept only if it ends with at least three corners, so a
        /// two-vertex polyline or a degenerate SOLID is dropped without error.
        /// </summary>
        private static void AddPolygon(List<Tuple<Polygon3D, string>> list, List<Point3D> corners, string layer)
        {
            var polygon = new Polygon3D();
            for (int i = 0; i < corners.Count; i++)
                polygon.AddCorner(corners[i], i == corners.Count - 1);
            if (polygon.CornerCount >= 3)
                list.Add(Tuple.Create(polygon, layer));
        }

        private static List<Point3D> EllipseCorners(Entity entity, int segments)
        {
            Point3D center = entity.Point(0);
            // Group 11 holds the end of the major axis relative to the centre, 40 the
            // minor-to-major ratio, and 41 and 42 the start and end parameters. A missing 42 means
            // a whole turn.
            Point3D major = entity.Point(1);
            double ratio = entity.Number(40);
            double start = entity.Number(41);
            double end = entity.Number(42, 2.0 * Math.PI);
            // An end at or before the start wraps once: start 5 and end 1 become 5 to 1 + 2π, so
            // the sweep passes through parameter 0.
            if (end <= start)
                end += 2.0 * Math.PI;
            // The minor axis is the major one turned a quarter turn, scaled by the ratio.
            int count = Math.Max(2, (int)Math.Ceiling(segments * (end - start) / (2.0 * Math.PI)));
            // A full ellipse stops one short so its first corner isn't repeated, while an arc gets
            // count + 1 corners so both ends appear. With 24 segments a half ellipse gives count
            // 12 and 13 corners; count never drops below 2.
            bool closed = DoubleUtility.Equals(end - start, 2.0 * Math.PI);
            var corners = new List<Point3D>();
            for (int i = 0; i < (closed ? count : count + 1); i++)
            {
                double t = start + (end - start) * i / count;
                // With major axis (2, 0) and ratio 0.5, t = π/2 gives the point centre + (0, 1),
                // the end of the minor axis.
                corners.Add(new Point3D(center.X + major.X * Math.Cos(t) - ratio * major.Y * Math.Sin(t),
                    center.Y + major.Y * Math.Cos(t) + ratio * major.X * Math.Sin(t), center.Z));
            }
            return corners;
        }

        /// <summary>
        /// The corners of a polyline; a segment with a bulge (the tangent of a quarter of its arc's
        /// angle) becomes arc pieces.
        /// </summary>
        private static List<Point3D> PolylineCorners(Entity entity, int segments)
        {
            var corners = new List<Point3D>();
            var vertices = entity.Vertices;
            for (int i = 0; i < vertices.Count; i++)
            {
                Point3D from = vertices[i].Item1;
                double bulge = vertices[i].Item2;
                corners.Add(from);
                // A straight segment needs no extra corners, and neither does the last vertex of
                // an open polyline, since no segment leaves it.
                if (bulge == 0.0 || (i == vertices.Count - 1 && !entity.Closed))
                    continue;
                Point3D to = vertices[(i + 1) % vertices.Count].Item1;
                // Bulge 1 gives an angle of π, a half circle; a negative bulge gives a negative
                // angle, which sweeps clockwise.
                double angle = 4.0 * Math.Atan(bulge);
                double chord = Math.Sqrt((to.X - from.X) * (to.X - from.X) + (to.Y - from.Y) * (to.Y - from.Y));
                // When both ends coincide the radius would divide by zero, so the vertex stays but
                // the arc is skipped.
                if (DoubleUtility.IsZero(chord))
                    continue;
                // For bulge 1 with a chord of 2, the radius is 2 / (2·sin(π/2)) = 1.
                double radius = chord / (2.0 * Math.Sin(Math.Abs(angle) / 2.0));
                // The centre lies off the chord's midpoint, to the left for a positive bulge.
                double offset = radius * Math.Cos(angle / 2.0) * Math.Sign(angle);
                // The centre moves from the midpoint along the chord's left normal (−dy,
                // dx)/chord. For a half circle the offset is radius·cos(π/2) = 0, so the centre is
                // the midpoint itself.
                double cx = (from.X + to.X) / 2.0 - offset * (to.Y - from.Y) / chord;
                double cy = (from.Y + to.Y) / 2.0 + offset * (to.X - from.X) / chord;
                double startAngle = Math.Atan2(from.Y - cy, from.X - cx);
                int pieces = Math.Max(1, (int)Math.Ceiling(segments * Math.Abs(angle) / (2.0 * Math.PI)));
                // Only the interior points are added, because the arc's ends are the polyline's
                // own vertices. A half circle at 24 segments gives 12 pieces and 11 new corners.
                for (int k = 1; k < pieces; k++)
                {
                    double a = startAngle + angle * k / pieces;
                    corners.Add(new Point3D(cx + radius * Math.Cos(a), cy + radius * Math.Sin(a), from.Z));
                }
            }
            return corners;
        }

        /// <summary>
        /// One entity of the ENTITIES section: its type, layer and group codes in file order. The
        /// vertices of a POLYLINE (its VERTEX entities) or an LWPOLYLINE are gathered with their bulges.
        /// </summary>
        private class Entity
        {
            /// <summary>
            /// The value of the 0 code that opened the entity, such as "LINE".
            /// </summary>
            public string Type;
            public string Layer = "0";
            /// <summary>
            /// Every non-zero pair of the entity in file order, including the layer's code 8.
            /// </summary>
            public readonly List<KeyValuePair<int, string>> Codes = new List<KeyValuePair<int, string>>();
            /// <summary>
            /// Filled by Finish: from VERTEX entities for a POLYLINE, from the entity's own codes
            /// for an LWPOLYLINE. Each vertex has its bulge, 0 when none is given.
            /// </summary>
            public readonly List<Tuple<Point3D, double>> Vertices = new List<Tuple<Point3D, double>>();

            /// <summary>
            /// Bit 1 of flag 70; with no 70 code the number is 0, so the polyline counts as open.
            /// </summary>
            public bool Closed => (((int)Number(70)) & 1) == 1;

            /// <summary>
            /// The first pair with the code wins. An LWPOLYLINE repeats 10 and 20 once per vertex,
            /// so this gives only its first vertex, and Finish reads the rest in order. A value
            /// that is not a number makes double.Parse throw.
            /// </summary>
            public double Number(int code, double missing = 0.0)
            {
                foreach (var pair in Codes)
                {
                    if (pair.Key == code)
                        return double.Parse(pair.Value, NumberStyles.Float, CultureInfo.InvariantCulture);
                }
                return missing;
            }

            /// <summary>
            /// Index 0 reads codes 10, 20 and 30, index 1 reads 11, 21 and 31; a missing Z comes
            /// back as 0.
            /// </summary>
            public Point3D Point(int index) => new Point3D(Number(10 + index), Number(20 + index), Number(30 + index));
        }

        private static IEnumerable<Entity> ReadEntities(string filePath)
        {
            // The whole file is read and the entity list built before anything is returned, so
            // read and format errors surface at the call itself.
            var pairs = ReadPairs(filePath);
            bool inEntities = false;
            Entity current = null;
            Entity polyline = null;
            var entities = new List<Entity>();

            for (int i = 0; i < pairs.Count; i++)
            {
                int code = pairs[i].Key;
                string value = pairs[i].Value;
                if (code != 0)
                {
                    // Outside an entity, the only codes looked at are the 2 code naming a section
                    // right after "0 SECTION". Entities in other sections, such as BLOCKS, are
                    // never created.
                    if (current == null)
                    {
                        if (code == 2 && i > 0 && pairs[i - 1].Key == 0 && pairs[i - 1].Value == "SECTION")
                            inEntities = value == "ENTITIES";
                        continue;
                    }
                    // If an entity carries several 8 codes, the last one sets the layer.
                    if (code == 8)
                        current.Layer = value;
                    current.Codes.Add(pairs[i]);
                    continue;
                }

                // A 0 code ends the entity before it.
                Finish(current, ref polyline, entities);
                current = null;
                if (value == "ENDSEC")
                {
                    inEntities = false;
                }
                else if (inEntities)
                {
                    current = new Entity { Type = value };
                }
            }
            // Closes the final entity of a file that ends without ENDSEC or EOF.
            Finish(current, ref polyline, entities);
            return entities;
        }

        private static void Finish(Entity entity, ref Entity polyline, List<Entity> entities)
        {
            if (entity == null)
                return;
            switch (entity.Type)
            {
                // Later VERTEX entities attach to this polyline until SEQEND arrives.
                case "POLYLINE":
                    polyline = entity;
                    entities.Add(entity);
                    break;
                case "VERTEX":
                    // A VERTEX outside any polyline is dropped. VERTEX and SEQEND never join the
                    // entity list, so they are never counted or imported.
                    polyline?.Vertices.Add(Tuple.Create(entity.Point(0), entity.Number(42)));
                    break;
                case "SEQEND":
                    polyline = null;
                    break;
                case "LWPOLYLINE":
                    // Each vertex is an X (10) then a Y (20), with an optional bulge (42) after it.
                    foreach (var pair in entity.Codes)
                    {
                        double number = pair.Key == 10 || pair.Key == 20 || pair.Key == 42
                            ? double.Parse(pair.Value, NumberStyles.Float, CultureInfo.InvariantCulture) : 0.0;
                        if (pair.Key == 10)
                            entity.Vertices.Add(Tuple.Create(new Point3D(number, 0.0, entity.Number(38)), 0.0));
                        else if (pair.Key == 20 && entity.Vertices.Count > 0)
                            entity.Vertices[entity.Vertices.Count - 1].Item1.Y = number;
                        else if (pair.Key == 42 && entity.Vertices.Count > 0)
                            entity.Vertices[entity.Vertices.Count - 1] = Tuple.Create(entity.Vertices[entity.Vertices.Count - 1].Item1, number);
                    }
                    entities.Add(entity);
                    break;
                default:
                    entities.Add(entity);
                    break;
            }
        }

        private static List<KeyValuePair<int, string>> ReadPairs(string filePath)
        {
            // Enough bytes to cover the binary DXF sentinel text checked below. A shorter file
            // simply yields fewer bytes.
            byte[] start = new byte[22];
            int read;
            using (var stream = File.OpenRead(filePath))
                read = stream.Read(start, 0, start.Length);
            string head = Encoding.ASCII.GetString(start, 0, read);
            // A DWG file opens with its version, such as AC1015; an ASCII DXF opens with a group code.
            if (head.Length >= 4 && head.StartsWith("AC", StringComparison.Ordinal) && char.IsDigit(head[2]))
            {
                throw new IXRARIXException("DWG drawings can't be read; save the drawing as DXF and import that file.");
            }
            if (head.StartsWith("AutoCAD Binary DXF", StringComparison.Ordinal))
            {
                throw new IXRARIXException("Binary DXF can't be read; save the drawing as ASCII DXF.");
            }

            // The file is opened a second time, this time as text. Each even-indexed line is a
            // code and the line after it is its value.
            string[] lines = File.ReadAllLines(filePath);
            var pairs = new List<KeyValuePair<int, string>>(lines.Length / 2);
            // An odd trailing line without a value is ignored.
            for (int i = 0; i + 1 < lines.Length; i += 2)
            {
                if (!int.TryParse(lines[i].Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out int code))
                    throw new IXRARIXException(string.Format("Line {0} of the DXF file is not a group code.", i + 1));
                // Values are trimmed, so any leading or trailing spaces in a text value are lost.
                pairs.Add(new KeyValuePair<int, string>(code, lines[i + 1].Trim()));
            }
            return pairs;
        }

        #endregion
    }
}
