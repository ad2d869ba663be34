/*
 * A named structural node with X and Y coordinates, whose Z always reads as zero through IPoint3D.
 * Each constructor creates its own Point3D, so vertices never share a location object. Write
 * brackets the base data and location with the current version on both sides. Read checks the
 * leading version, reads in the same order and then checks the trailing copy. Graphics come from
 * the static GraphicsFactory delegate, which must be assigned before CreateVisual runs.
 */
using System;
using System.IO;

using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Data;
using IXRARIX.Data.TwoD;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    public class Vertex : StructureObject, IPoint3D, IMutablePoint2D, IVertex
    {
        const int CurrentVersion = 20170622;

        public static Action<Vertex> GraphicsFactory;

        Point3D mLocation;

        public Vertex() :
            base("vertex")
        {
            mLocation = new Point3D();
        }

        /// <summary>
        /// Copies the given point into a new Point3D rather than keeping the caller's reference.
        /// </summary>
        public Vertex(string name, IPoint3D point) :
            base(name)
        {
            mLocation = new Point3D(point);
        }

        public Vertex(double x, double y, string name) :
            base(name)
        {
            mLocation = new Point3D(x, y, 0.0);
        }

        public Vertex(Vertex v) :
            base(v)
        {
            mLocation = new Point3D(v.mLocation);
        }

        IMutablePoint2D IMutablePoint2D.Clone()
        {
            return new Vertex(this);
        }

        public double X
        {
            get { return mLocation.X; }
            set
            {
                CheckID();
                mLocation.X = value;
            }
        }

        public double Y
        {
            get { return mLocation.Y; }
            set
            {
                CheckID();
                mLocation.Y = value;
            }
        }

        /// <summary>
        /// This is an explicit implementation: reading Z through IPoint3D always gives 0, whatever
        /// Z the stored point holds.
        /// </summary>
        double IPoint3D.Z => 0.0;

        public override string IsValid()
        {
            return (null);
        }

        protected override void CreateVisual()
        {
            GraphicsFactory(this);
        }

        /// <summary>
        /// Copies the base data from the other vertex, then replaces the location with a copy of
        /// that vertex's point.
        /// </summary>
        public override void PrivateProjectAssignment(IBaseData idata)
        {
            Vertex v = idata as Vertex;

            base.PrivateProjectAssignment(v);

            mLocation = new Point3D(v.mLocation);
        }

        /// <summary>
        /// The write order matches Read: version, base data, location, then the version again.
        /// </summary>
        public override void Write(System.IO.BinaryWriter stream)
        {
            stream.Write(CurrentVersion);

            base.Write(stream);

            mLocation.Write(stream);

            stream.Write(CurrentVersion);
        }

        public override void Read(System.IO.BinaryReader stream, IReadReference project)
        {
            int version = ReadFile.CheckVersion(stream, "Node", CurrentVersion);

            base.Read(stream, project);

            mLocation = new Point3D();
            mLocation.Read(stream);

            // The version read at the start is passed on to the trailing check.
            ReadFile.DoubleCheckVersion(stream, version);
        }

        public override string ToString()
        {
            // Example: a vertex named "A" gives "A" followed by a space and the location text. An
            // empty or whitespace name falls back to "Vertex".
            string retVal = "Vertex";
            if (!string.IsNullOrWhiteSpace(Name))
            {
                retVal = Name;
            }
            if (mLocation != null)
            {
                retVal += " ";
                retVal += mLocation.ToString();
            }
            return (retVal);
        }
    }
}
