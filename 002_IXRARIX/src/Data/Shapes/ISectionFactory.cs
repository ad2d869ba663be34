/*
 * Writes a section to a binary stream and reads it back. Each record is a type tag string followed
 * by either a library path or the shape's dimensions, with the same version number written before
 * and after. Read must consume the fields in exactly the order Write emits them.
 */
using System.IO;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Shapes.Database;
using IXRARIX.Data.Shapes.Parametric;

namespace IXRARIX.Data.Shapes
{
    /// <summary>
    /// Writes a section into a project file: a library shape by its path, a parametric shape by its
    /// kind and dimensions.
    /// </summary>
    public static class ISectionFactory
    {
        public static void Write(BinaryWriter stream, ISection shape)
        {
            // This number and the one written at the end enclose the record. Read checks the first
            // one and passes the version it gets to a second check after the body.
            stream.Write(20250801);
            switch (shape)
            {
                // A library shape stores only its path, so reading it back depends on the library
                // still holding that path.
                case DB_Base db: stream.Write("Database"); stream.Write(db.Path); break;
                case RectangleShape r: stream.Write("Rectangle"); stream.Write(r.Depth); stream.Write(r.Width); break;
                case CircleShape c: stream.Write("Circle"); stream.Write(c.Diameter); break;
                // Tee writes flange thickness before web thickness, while Spandrel writes them the
                // other way round. Each order must match the argument order Read passes to that
                // shape's constructor.
                case TeeShape t: stream.Write("Tee"); stream.Write(t.Depth); stream.Write(t.Width); stream.Write(t.FlangeThickness); stream.Write(t.WebThickness); break;
                case SpandrelShape s: stream.Write("Spandrel"); stream.Write(s.Depth); stream.Write(s.Width); stream.Write(s.WebThickness); stream.Write(s.FlangeThickness); break;
                default: throw new IXRARIXException("Unknown section type " + shape.GetType().Name);
            }
            stream.Write(20250801);
        }

        public static ISection Read(BinaryReader stream)
        {
            int version = ReadFile.CheckVersion(stream, "Section", 20250801);
            ISection shape;
            switch (stream.ReadString())
            {
                case "Database":
                    string path = stream.ReadString();
                    // The lookup ignores case. A path that is not in the library stops the read
                    // with an exception instead of yielding a null shape.
                    shape = ShapeDatabase.DB.FindShapeByPath(path, true) ?? throw new IXRARIXException("The shape " + path + " is not in the shape library.");
                    break;
                // C# evaluates arguments left to right, so the doubles are read in the order Write
                // wrote them: depth, then width.
                case "Rectangle": shape = new RectangleShape(stream.ReadDouble(), stream.ReadDouble()); break;
                case "Circle": shape = new CircleShape(stream.ReadDouble()); break;
                case "Tee": shape = new TeeShape(stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble()); break;
                case "Spandrel": shape = new SpandrelShape(stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble(), stream.ReadDouble()); break;
                // A tag that Write never produces ends the read here.
                default: throw new IXRARIXException("Unknown section type in file.");
            }
            ReadFile.DoubleCheckVersion(stream, version);
            return shape;
        }
    }
}
