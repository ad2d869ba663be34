/*
 * Models a reinforcement bar in a concrete section by holding a location, its own copy of a cross
 * section and a rotation about Z. It saves these in a versioned binary layout and reads them back.
 * It also turns the section's outline and hole polygons into mesh areas. The public setters call
 * CheckID before changing any state. Polygons are first rotated about the section origin, then
 * shifted to the bar's X and Y when the mesh areas are built. Visuals come from an optional static
 * callback.
 */
using IXRARIX.Core.Engineering;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Mesher;
using IXRARIX.Data;
using IXRARIX.Data.Materials;
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using IXRARIX.Core.Utility;


namespace IXRARIX.ConcreteSection.Data.Structure
{
    public class Reinforcement : StructureObject, IMutablePoint2D, IPoint3D
    {
        /// <summary>
        /// Written both before and after the payload. Read checks the leading value, and
        /// DoubleCheckVersion compares the trailing one against the version that was read.
        /// </summary>
        private const int CurrentFileFormatID = 20180730;

        /// <summary>
        /// Invoked by CreateVisual. When no handler is assigned, no visual is created.
        /// </summary>
        public static Action<Reinforcement> GraphicsFactory;
        #region Old Data
        private Point3D mLocation;
        private ReinforcementSection mCrossSection;
        private double mRotation; // Z

        public Reinforcement() : base("reinforcement")
        {
            mLocation = new Point3D();
            mCrossSection = new ReinforcementSection();
            mRotation = 0;
        }

        /// <summary>
        /// The node and section are copied, so later changes to the caller's objects do not reach
        /// this bar.
        /// </summary>
        public Reinforcement(string name, IPoint3D node, ReinforcementSection section) : base(name)
        {
            mLocation = new Point3D(node);
            mCrossSection = new ReinforcementSection(section);
            mRotation = 0;
        }

        public Reinforcement(Reinforcement reinforcement) : base(reinforcement)
        {
            mLocation = new Point3D(reinforcement.mLocation);
            mCrossSection = new ReinforcementSection(reinforcement.mCrossSection);
            mRotation = reinforcement.mRotation;
        }

        IMutablePoint2D IMutablePoint2D.Clone()
        {
            return new Reinforcement(this);
        }

        public ReinforcementSection Section
        {
            get { return mCrossSection; }
            set
            {
                Debugging.AssertObject(value, "cross section sent to Reinforcement Section");
                CheckID();
                // The setter stores a copy of the value given, while the getter hands out the
                // stored instance itself.
                mCrossSection = new ReinforcementSection(value);
            }
        }
        public Steel Steel
        {
            get
            {
                return mCrossSection.Steel;
            }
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
        /// Always reports 0, whatever Z the stored location holds.
        /// </summary>
        double IPoint3D.Z
        {
            get { return 0; }
        }
        public double Rotation
        {
            get { return mRotation; }
            set
            {
                CheckID();
                mRotation = value;
            }
        }


        public override string IsValid()
        {
            return null;
        }

        protected override void CreateVisual()
        {
            GraphicsFactory?.Invoke(this);
        }
        #endregion
        /// <summary>
        /// Expects another Reinforcement. After the base assignment, it replaces section, location
        /// and rotation with copies of that object's values.
        /// </summary>
        public override void PrivateProjectAssignment(IBaseData idata)
        {
            var reinforcement = idata as Reinforcement;
            base.PrivateProjectAssignment(reinforcement);
            mCrossSection = new ReinforcementSection(reinforcement.mCrossSection);
            mLocation = new Point3D(reinforcement.mLocation);
            mRotation = reinforcement.mRotation;
        }

        public override void Write(BinaryWriter stream)
        {
            stream.Write(CurrentFileFormatID);
            base.Write(stream);
            mLocation.Write(stream);
            mCrossSection.Write(stream);
            stream.Write(mRotation);
            stream.Write(CurrentFileFormatID);
        }

        public override void Read(BinaryReader stream, IReadReference project)
        {
            // The version returned here decides which fields follow in the stream.
            var version = ReadFile.CheckVersion(stream, "Reinforcement", CurrentFileFormatID);
            base.Read(stream, project);
            mLocation.Read(stream);
            mCrossSection = new ReinforcementSection(stream, (ReadReference)project);
            // Data older than 20171204 has no rotation field, so nothing is read and rotation
            // becomes 0. For example, version 20180730 reads one double here.
            mRotation = version < 20171204 ? 0 : stream.ReadDouble();
            ReadFile.DoubleCheckVersion(stream, version);
        }
        #region Meshing
        /// <summary>
        /// Each rotated outline becomes one mesh area built with the bar's steel. Every hole is
        /// added to every area, and only then is the area moved by X and Y. For example, a section
        /// with 2 outlines and 1 hole yields 2 areas, and each carries that hole.
        /// </summary>
        public IEnumerable<IMeshArea> MeshAreas()
        {
            var meshAreas = new List<IMeshArea>();
            foreach (var outline in Outlines)
            {
                var area = new MeshArea(ID, Name, outline, Steel, 1);
                foreach (var hole in Holes) { area.AddHole(hole); }
                var moved = area.CopyAndMove(X, Y);
                meshAreas.Add(moved);
            }
            return meshAreas;
        }
        public IEnumerable<IPolygon3D> Outlines
        {
            get
            {
                // The count is read when the property is accessed, but the polygons themselves are
                // fetched only when the result is enumerated.
                var count = mCrossSection.BaseShape.Outlines;
                return Shapes(count, mCrossSection.BaseShape.OutlinePolygon);
            }
        }
        public IEnumerable<IPolygon3D> Holes
        {
            get
            {
                var count = mCrossSection.BaseShape.Holes;
                return Shapes(count, mCrossSection.BaseShape.HolePolygon);
            }
        }
        /// <summary>
        /// Deferred: source and Rotate run on each enumeration, so a rotation changed after the
        /// property call is still applied.
        /// </summary>
        private IEnumerable<IPolygon3D> Shapes(int count, Func<int, IPolygon3D> source)
        {
            return Enumerable.Range(0, count).Select(i => Rotate(source(i)));
        }
        private IPolygon3D Rotate(IPolygon3D poly)
        {
            // With a zero rotation the polygon is returned unchanged and no new polygon is built.
            if (mRotation.NotZero())
            {
                // Every polygon turns about the section origin around global Z, so holes and
                // outline pieces keep their places relative to each other.
                var origin = new Point3D();
                IPolygon3D rotated = new Polygon3D(poly.CornerPoints.Select(pt => pt.WithRotateAbout(origin, mRotation, Vector3D.GlobalZ)));
                return rotated;
            }
            else
            {
                // This is the same instance supplied by the base shape, not a copy.
                return poly;
            }
        }
        #endregion
    }
}
