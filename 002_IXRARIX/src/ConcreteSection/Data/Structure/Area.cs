using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;

using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.Data;
using IXRARIX.Data.TwoD;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    /// <summary>
    /// A concrete boundary of the section, or a hole in it, outlined by its vertices.
    /// </summary>
    /// <remarks>
    /// A rectangle, circle or regular polygon is defined by its centre vertex, its size and its
    /// angle Theta; its vertices sit at the control points those give (the four corners, four
    /// quadrant points, or the corners of the polygon). A user-drawn area is its vertex list only.
    /// A circle's outline is drawn through CircleSegments points around the centre.
    /// </remarks>
    public class Area : StructureObject, IArea, IEnumerable<Vertex>
    {
        public enum AreaType
        {
            CustomizedVertexList,
            Rectangle,
            Circle,
            EqualSidedPolygon
        }

        const int CurrentVersion = 20250701;
        const int CircleSegments = 72;

        public static Action<Area> GraphicsFactory;

        private AreaType mType;
        private bool mIsHole;
        private Vertex mCenter;
        private List<Vertex> mVertices;
        private double mWidth;
        private double mHeight;
        private double mRadius;
        private int mSideCount;
        private double mTheta;
        private Polygon3D mOutline;

        /// <summary>
        /// The area's own mesh settings; replaced, never changed in place.
        /// </summary>
        public MeshSettings Mesh { get; set; } = new MeshSettings();

        #region Creation

        public Area() :
            base("area")
        {
            mType = AreaType.CustomizedVertexList;
            mVertices = new List<Vertex>();
            mOutline = new Polygon3D();
        }

        /// <summary>
        /// A template copy: same shape and vertices, no ID.
        /// </summary>
        public Area(Area a) :
            base(a)
        {
            Copy(a);
        }

        /// <summary>
        /// A user-drawn area through the given vertices.
        /// </summary>
        public Area(string name, List<Vertex> vertices) :
            base(name)
        {
            mType = AreaType.CustomizedVertexList;
            SetBoundary(null, vertices);
        }

        /// <summary>
        /// A shape of the given type around center; its size and angle are read from the vertices,
        /// which must be its control points (see GetControlPoints).
        /// </summary>
        public Area(string name, Vertex center, AreaType type, List<Vertex> vertices) :
            base(name)
        {
            mType = type;
            mSideCount = vertices.Count;
            SetBoundary(center, vertices);
            // A circle's outline is drawn from its radius, which is read from the vertices.
            ReadShapeFromVertices();
            SetupBoundary();
        }

        /// <summary>
        /// An area through the given vertices with the hole flag of template. The shape of template
        /// is kept when its control points are these vertices; otherwise the area is user drawn.
        /// </summary>
        public Area(string name, List<Vertex> vertices, Area template) :
            base(name)
        {
            Copy(template);
            SetBoundary(mType == AreaType.CustomizedVertexList ? null : mCenter, vertices);
            if (NotUserVertexPolygon && !SameLocations(GetControlPoints(), vertices))
            {
                mType = AreaType.CustomizedVertexList;
                SetBoundary(null, vertices);
            }
        }

        /// <summary>
        /// original moved: the same shape around a new center, through new vertices.
        /// </summary>
        public Area(Vertex center, List<Vertex> vertices, Area original) :
            base(original)
        {
            Copy(original);
            SetBoundary(center, vertices);
        }

        private void Copy(Area a)
        {
            mType = a.mType;
            mIsHole = a.mIsHole;
            mWidth = a.mWidth;
            mHeight = a.mHeight;
            mRadius = a.mRadius;
            mSideCount = a.mSideCount;
            mTheta = a.mTheta;
            Mesh = a.Mesh;
            SetBoundary(a.mCenter, a.mVertices);
        }

        #endregion

        #region Shape

        public AreaType Type => mType;

        /// <summary>
        /// True for a rectangle, circle or regular polygon, whose vertices follow its size.
        /// </summary>
        public bool NotUserVertexPolygon => mType != AreaType.CustomizedVertexList;

        public bool IsHole
        {
            get { return mIsHole; }
            set { CheckID(); mIsHole = value; }
        }

        public Vertex Center
        {
            get { return mCenter; }
            set { CheckID(); mCenter = value; }
        }

        public double Width
        {
            get { return mWidth; }
            set { CheckID(); mWidth = value; }
        }

        public double Height
        {
            get { return mHeight; }
            set { CheckID(); mHeight = value; }
        }

        public double Radius
        {
            get { return mRadius; }
            set { CheckID(); mRadius = value; }
        }

        public int SideCount
        {
            get { return mSideCount; }
            set { CheckID(); mSideCount = value; }
        }

        /// <summary>
        /// The angle of the shape's local x axis, in radians.
        /// </summary>
        public double Theta
        {
            get { return mTheta; }
            set { CheckID(); mTheta = value; }
        }

        public IReadOnlyList<Vertex> Vertices => mVertices;

        public IPolygon3D OutsideBoundary => mOutline;

        public IPoint3D Centroid => mOutline.Centroid;

        /// <summary>
        /// The section lies in the XY plane, so every area faces along Z.
        /// </summary>
        public IVector3D NormalDirection => new Vector3D(0, 0, 1);

        /// <summary>
        /// A solid area's concrete is meshed into plates by the mesher; a hole is not.
        /// </summary>
        public bool AutoMeshPlates => !mIsHole;

        /// <summary>
        /// The area of the outline; a hole counts as negative, so the sum over a boundary and its
        /// holes is the net concrete area.
        /// </summary>
        public double NetArea => mIsHole ? -mOutline.Area : mOutline.Area;

        /// <summary>
        /// Where the vertices of a rectangle, circle or regular polygon go: the corners (from the
        /// lower left, counter-clockwise), the quadrant points or the polygon's corners, each turned
        /// by Theta about the centre. A user-drawn area gives its own vertices.
        /// </summary>
        public IEnumerable<IPoint3D> GetControlPoints()
        {
            switch (mType)
            {
                case AreaType.Rectangle:
                    return new[]
                    {
                        Turned(-mWidth / 2, -mHeight / 2), Turned(mWidth / 2, -mHeight / 2),
                        Turned(mWidth / 2, mHeight / 2), Turned(-mWidth / 2, mHeight / 2)
                    };
                case AreaType.Circle:
                    return OnCircle(4);
                case AreaType.EqualSidedPolygon:
                    return OnCircle(mSideCount);
                default:
                    return mVertices;
            }
        }

        private IPoint3D Turned(double x, double y) => Turn(new Point3D(mCenter.X + x, mCenter.Y + y));

        /// <summary>
        /// The corners of the regular polygon of count sides on the circle, turned by the angle.
        /// </summary>
        private IEnumerable<IPoint3D> OnCircle(int count) => new Polygon3D(mRadius, Math.Max(count, 0), mCenter).CornerPoints.Select(Turn).ToList();

        /// <summary>
        /// Size and angle from the vertices: a rectangle's first side gives its width and angle, the
        /// second its height; a circle's or polygon's first vertex gives its radius and angle.
        /// </summary>
        private void ReadShapeFromVertices()
        {
            if (mCenter == null || mVertices.Count == 0)
                return;

            var v0 = mVertices[0];
            switch (mType)
            {
                case AreaType.Rectangle:
                    if (mVertices.Count < 3)
                        return;
                    mWidth = v0.DistanceTo(mVertices[1]);
                    mHeight = mVertices[1].DistanceTo(mVertices[2]);
                    mTheta = Math.Atan2(mVertices[1].Y - v0.Y, mVertices[1].X - v0.X);
                    break;
                case AreaType.Circle:
                case AreaType.EqualSidedPolygon:
                    mRadius = mCenter.DistanceTo(v0);
                    mTheta = Math.Atan2(v0.Y - mCenter.Y, v0.X - mCenter.X);
                    break;
            }
        }

        /// <summary>
        /// After the vertices were turned in place, the angle (and size) follow them.
        /// </summary>
        public void FixupAfterRotation()
        {
            ReadShapeFromVertices();
            SetupBoundary();
        }

        #endregion

        #region Vertices and outline

        /// <summary>
        /// Takes a new vertex list. With rebuild set, a shape whose control points are not these
        /// vertices becomes user drawn (for example a rectangle that got a fifth vertex).
        /// </summary>
        public void ModifyOutsideBoundary(List<Vertex> vertices, bool rebuild)
        {
            CheckID();
            SetBoundary(mCenter, vertices);
            if (rebuild && NotUserVertexPolygon && !SameLocations(GetControlPoints(), vertices))
            {
                mType = AreaType.CustomizedVertexList;
            }
        }

        public void PrivateProjectSetBoundary(Vertex center, List<Vertex> vertices)
        {
            SetBoundary(center, vertices);
        }

        void IArea.PrivateProjectModifyBoundary(IReadOnlyList<IVertex> list)
        {
            SetBoundary(mCenter, list.Cast<Vertex>().ToList());
        }

        private void SetBoundary(Vertex center, IEnumerable<Vertex> vertices)
        {
            StopObservingAll();
            mCenter = center;
            mVertices = vertices.ToList();
            Observe(mCenter);
            foreach (var v in mVertices)
                Observe(v);
            SetupBoundary();
        }

        /// <summary>
        /// Draws the outline again from the vertices (a circle from its centre and radius);
        /// false when it is no valid boundary.
        /// </summary>
        public bool SetupBoundary()
        {
            if (mType == AreaType.Circle && mCenter != null)
                mOutline = new Polygon3D(OnCircle(CircleSegments));
            else
                mOutline = new Polygon3D(mVertices.Select(v => (IPoint3D)new Point3D(v)));

            return OutlineError() == null;
        }

        private IPoint3D Turn(IPoint3D p)
        {
            double c = Math.Cos(mTheta), s = Math.Sin(mTheta);
            double x = p.X - mCenter.X, y = p.Y - mCenter.Y;
            return new Point3D(mCenter.X + x * c - y * s, mCenter.Y + x * s + y * c);
        }

        public bool UsesVertex(Vertex v) => v != null && (mVertices.Contains(v) || mCenter == v);

        bool IArea.UsesVertex(IVertex v) => UsesVertex(v as Vertex);

        public ETAreaHit HitTest(IPoint3D pt)
        {
            return mOutline.CornerCount > 2 && mOutline.IsPointInArea(pt, true, DoubleUtility.Tolerance, out HitDetails details)
                ? ETAreaHit.AREA_HIT
                : ETAreaHit.NO_HIT;
        }

        private static bool SameLocations(IEnumerable<IPoint3D> a, IReadOnlyList<Vertex> b)
        {
            var list = a.ToList();
            return list.Count == b.Count && list.Zip(b, (p, v) => p.DistanceTo(v) <= 1e-6 * Math.Max(1.0, p.DistanceTo(Point3D.Origin))).All(x => x);
        }

        #endregion

        #region Validity

        public override string IsValid()
        {
            switch (mType)
            {
                case AreaType.Rectangle:
                    if (mWidth <= 0 || mHeight <= 0)
                        return "The width and height of a rectangle must be greater than zero.";
                    break;
                case AreaType.Circle:
                    if (mRadius <= 0)
                        return "The radius of a circle must be greater than zero.";
                    break;
                case AreaType.EqualSidedPolygon:
                    if (mRadius <= 0)
                        return "The radius of a polygon must be greater than zero.";
                    if (mSideCount < 3)
                        return "A polygon needs at least three sides.";
                    break;
            }

            return OutlineError();
        }

        /// <summary>
        /// A boundary needs three distinct corners, an area, and sides that do not cross.
        /// </summary>
        private string OutlineError()
        {
            if (mOutline.CornerPoints.DistinctByLocation(DoubleUtility.Tolerance).Count() < 3)
                return "A concrete boundary needs at least three vertices.";

            if (mOutline.Area.IsZero())
                return "A concrete boundary must enclose an area.";

            var sides = mOutline.Sides.Select(s => new Line3D(s.StartPoint, s.EndPoint)).ToList();
            for (int i = 0; i < sides.Count; i++)
            {
                for (int j = i + 2; j < sides.Count; j++)
                {
                    if (i == 0 && j == sides.Count - 1)
                        continue;
                    if (sides[i].SegmentIntersection(sides[j]) != null)
                        return "The sides of a concrete boundary must not cross.";
                }
            }

            return null;
        }

        #endregion

        #region Project

        protected override void CreateVisual()
        {
            GraphicsFactory?.Invoke(this);
        }

        public override void PrivateProjectAssignment(IBaseData idata)
        {
            var a = idata as Area;

            base.PrivateProjectAssignment(a);

            Copy(a);
        }

        #endregion

        #region Persistence

        public override void Write(BinaryWriter stream)
        {
            stream.Write(CurrentVersion);

            base.Write(stream);

            stream.Write((int)mType);
            stream.Write(mIsHole);
            stream.Write(mCenter?.ID ?? -1);
            stream.Write(mVertices.Count);
            foreach (var v in mVertices)
                stream.Write(v.ID);
            stream.Write(mWidth);
            stream.Write(mHeight);
            stream.Write(mRadius);
            stream.Write(mSideCount);
            stream.Write(mTheta);

            stream.Write(CurrentVersion);
        }

        /// <summary>
        /// The vertices are found by their IDs, so they must have been read first.
        /// </summary>
        public override void Read(BinaryReader stream, IReadReference project)
        {
            int version = ReadFile.CheckVersion(stream, "Area", CurrentVersion);

            base.Read(stream, project);

            mType = (AreaType)stream.ReadInt32();
            mIsHole = stream.ReadBoolean();
            int centerID = stream.ReadInt32();
            var center = centerID < 0 ? null : project.FindObjectByID<Vertex>(centerID);
            int count = stream.ReadInt32();
            var vertices = new List<Vertex>();
            for (int i = 0; i < count; i++)
                vertices.Add(project.ReadProjectID<Vertex>(stream));
            mWidth = stream.ReadDouble();
            mHeight = stream.ReadDouble();
            mRadius = stream.ReadDouble();
            mSideCount = stream.ReadInt32();
            mTheta = stream.ReadDouble();

            ReadFile.DoubleCheckVersion(stream, version);

            SetBoundary(center, vertices);
        }

        #endregion

        public IEnumerator<Vertex> GetEnumerator() => mVertices.GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator() => mVertices.GetEnumerator();
    }
}
