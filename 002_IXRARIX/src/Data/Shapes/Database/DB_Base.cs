using System.Collections.Generic;
using IXRARIX.Core.Geometry;
using IXRARIX.Core.Interfaces;
using IXRARIX.Data.Shapes.Parametric;

namespace IXRARIX.Data.Shapes.Database
{
    /// <summary>
    /// A named shape of the shape library, found by its library path. Its geometry and properties
    /// are those of the parametric shape it is drawn as.
    /// </summary>
    public abstract class DB_Base : ISection
    {
        private readonly string mPath;
        private readonly string mName;
        private readonly string mDefaultMaterial;
        private readonly BaseParametricShape mGeometry;

        /// <param name="path">Library path, e.g. "IXRARIX\Rebar\English\#8".</param>
        /// <param name="defaultMaterial">Short name of the material the shape usually comes in.</param>
        protected DB_Base(string path, string name, string defaultMaterial, BaseParametricShape geometry)
        {
            mPath = path;
            mName = name;
            mDefaultMaterial = defaultMaterial;
            mGeometry = geometry;
        }

        public string Path => mPath;
        public string DefaultMaterial => mDefaultMaterial;

        /// <summary>
        /// The kind of material the shape usually comes in (Steel, ...), or null if it names none
        /// the material library knows.
        /// </summary>
        public System.Type PrimaryMaterial => Materials.MaterialDatabase.DB.MaterialFromShortName(mDefaultMaterial)?.GetType();

        #region ISection
        public ShapeSource Source => ShapeSource.DatabaseShape;
        public IShapeGeometry DrawingGeometry => mGeometry;
        public string SectionName => mName;
        public bool IsSameShape(ISection shape) => shape is DB_Base other && other.mPath == mPath;
        public ISection CloneIfMutable() => this;

        public int Outlines => mGeometry.Outlines;
        public int Holes => mGeometry.Holes;
        public IEnumerable<IArc2D> Outline(int partNumber) => mGeometry.Outline(partNumber);
        public IEnumerable<IArc2D> Hole(int partNumber) => mGeometry.Hole(partNumber);
        public IPolygon3D OutlinePolygon(int partNumber) => mGeometry.OutlinePolygon(partNumber);
        public IPolygon3D HolePolygon(int partNumber) => mGeometry.HolePolygon(partNumber);
        #endregion

        #region IAnalysisBlob
        public double Area => mGeometry.Area;
        public double I1 => mGeometry.I1;
        public double I2 => mGeometry.I2;
        public double? J => mGeometry.J;
        public double? Cw => mGeometry.Cw;
        public double S1Plus => mGeometry.S1Plus;
        public double S1Minus => mGeometry.S1Minus;
        public double S2Plus => mGeometry.S2Plus;
        public double S2Minus => mGeometry.S2Minus;
        public double ShearArea1 => mGeometry.ShearArea1;
        public double ShearArea2 => mGeometry.ShearArea2;
        public double PrincipalAngle => mGeometry.PrincipalAngle;
        #endregion
    }
}
