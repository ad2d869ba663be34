/*
 * Abstract base for structural model objects, adding enums for moving and naming, reading of an
 * older binary layout, and a point for placing annotations. IsLegacy peeks at the leading version
 * without consuming it, so a caller can choose between the legacy reader and the current reader at
 * the same stream position. ReadLegacy consumes the common legacy header. ReadLegacyVertex reads
 * that header followed by a separately versioned block of three coordinates.
 */
using System.IO;

using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.Data;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    public abstract class StructureObject : BaseData
    {
        public enum MoveMethod
        {
            MoveOrigin,
            Selected,
            EntireModel,
            EntireModelToGeometricCenter,
            EntireModelOriginAtMinCoordinate
        }

        public enum NameOrder
        {
            X_Y_Z = 0,
            Y_X_Z,
            Polar_Z,

            Y_Z_X,
            Z_X_Y,
            X_Z_Y,
            Z_Y_X,

            Polar_X,
            Polar_Y
        }

        /// <summary>
        /// This is the highest header version that ReadLegacy accepts.
        /// </summary>
        static int LegacyVersion = 20140122;

        protected StructureObject(string name) :
            base(name)
        {
            return;
        }

        protected StructureObject(StructureObject d) : 
            base(d)
        {
            return;
        }

        public static bool IsLegacy(System.IO.BinaryReader stream)
        {
            // The position is recorded and restored so the version is left for the reader that
            // follows. This requires a seekable stream.
            long pos = stream.BaseStream.Position;
            int version = stream.ReadInt32();
            stream.BaseStream.Seek(pos, SeekOrigin.Begin);
            // Only these two exact values count as legacy. Any other value goes to the normal
            // reader.
            if (version == 20140122 || version == 20090203)
            {
                return (true);
            }
            else
            {
                return (false);
            }
        }

        public void ReadLegacy(System.IO.BinaryReader stream, string className)
        {
            int version = stream.ReadInt32();
            // Any positive version up to LegacyVersion is accepted, so the layout branch below
            // depends on the exact number.
            if (version < 1 || version > LegacyVersion)
            {
                throw new IXRARIXException(string.Format("{0}.Read(): Bad file format? Version number read = {1}.", className, version));
            }

            Name = stream.ReadString();
            uint groupid = stream.ReadUInt32();
            // The group id is stored as unsigned and cast to int, so values above int.MaxValue
            // become negative.
            PrivateProjectSetID((int)groupid);
            stream.ReadUInt32();    // flags

            // The boolean, like the flags above, is read only to move past it.
            stream.ReadBoolean();
            // Headers older than LegacyVersion store three 32-bit ids, and later ones store three
            // 64-bit ids. All of them are discarded. Example: version 20090203 skips 12 bytes
            // here, while 20140122 skips 24.
            if (version < 20140122)
            {
                stream.ReadInt32();    // fMaterialID
                stream.ReadInt32();    // fPropertyID
                stream.ReadInt32();    // fLabelID
            }
            else
            {
                stream.ReadInt64();    // fMaterialID
                stream.ReadInt64();    // fPropertyID
                stream.ReadInt64();    // fLabelID
            }
        }

        public void ReadLegacyVertex(System.IO.BinaryReader stream, string className, out double x, out double y, out double z)
        {
            ReadLegacy(stream, className);

            // The vertex block carries its own version, which is checked against a lower ceiling
            // than the header's version.
            int version = stream.ReadInt32();
            if (version < 1 || version > 20090203)
            {
                throw new IXRARIXException(string.Format("{0}.Read(): Bad vertex file format? Version number read = {1}.", className, version));
            }
            x = stream.ReadDouble();
            y = stream.ReadDouble();
            z = stream.ReadDouble();
        }

        public virtual IPoint3D AnnotationPoint
        {
            get
            {
                // The types are checked in order, so a type implementing several of them uses the
                // first match. A point is its own annotation point, a line gives its midpoint, and
                // a plate or area gives its centroid. Anything else gives null.
                if (this is IPoint3D)
                {
                    return (this as IPoint3D);
                }
                else if (this is ILine3D)
                {
                    return (ILine3DExtensions.MidPoint(this as ILine3D));
                }
                else if (this is Core.Engineering.Plate.IPlate)
                {
                    return (this as Core.Engineering.Plate.IPlate).Centroid;
                }
                else if (this is Area)
                {
                    return ((this as Area).Centroid);
                }
                return (null);
            }
        }
    }
}
