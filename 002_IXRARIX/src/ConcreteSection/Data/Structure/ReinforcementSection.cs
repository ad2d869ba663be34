/*
 * Pairs a cross-section shape with its steel material and reads and writes the pair in the binary
 * project format. Shapes are cloned when mutable, both on the way in and in CloneOfBaseShape, so
 * changing the reference a caller passed doesn't alter the stored shape. The steel comes from the
 * caller, from a database shape's default material, or from the default reinforcing steel as a
 * fallback.
 */
using System.IO;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Materials;
using IXRARIX.Data.Shapes;
using IXRARIX.Data.Shapes.Database;
using IXRARIX.Data.Shapes.Parametric;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    public class ReinforcementSection
    {
        private readonly ISection mShape;
        private Steel mSteel;
        /// <summary>
        /// Parametric sources get a 0.5 by 0.5 rectangle; every other source gets the database
        /// shape found as "#8".
        /// </summary>
        public static ReinforcementSection CreateDefault(ShapeSource source)
        {
            return new ReinforcementSection(source == ShapeSource.StandardParametric ? DefaultParametric() : GetEight());
        }
        private static ISection DefaultParametric()
        {
            return new RectangleShape(0.5, 0.5);
        }
        private static ISection GetEight()
        {
            return ShapeDatabase.DB.FindShape("#8", true, true);
        }
        public static Steel DefaultSteelMaterial => MaterialDatabase.DB.MaterialFromPath("IXRARIX\\Steel\\ASTM A615 Grade 60") as Steel;
        /// <summary>
        /// A #8 bar of the default steel, until a project file's section is read in.
        /// </summary>
        public ReinforcementSection()
            : this(GetEight())
        {
        }
        /// <summary>
        /// This goes through the two-argument constructor, so toCopy's shape is cloned again if it
        /// is mutable, while the steel reference is shared.
        /// </summary>
        public ReinforcementSection(ReinforcementSection toCopy)
            : this(toCopy.mShape, toCopy.mSteel)
        {
        }
        public ReinforcementSection(ISection shape)
        {
            Debugging.AssertObject(shape, "shape sent to ReinforcementSection");
            mShape = shape.CloneIfMutable();
            mSteel = DefaultSteelMaterial;
            // A database shape names its own default material. If that lookup finds nothing or a
            // non-steel material, the as cast yields null and the default steel is used.
            if (shape is DB_Base dbBase)
            {
                mSteel = MaterialDatabase.DB.MaterialFromShortName(dbBase.DefaultMaterial) as Steel;
            }
            if (mSteel is null)
            {
                mSteel = DefaultSteelMaterial;
            }
        }
        public ReinforcementSection(ISection shape, Steel steel)
        {
            Debugging.AssertObject(shape, "shape sent to ReinforcementSection");
            mShape = shape.CloneIfMutable();
            Debugging.AssertObject(steel, "material set to ReinforcementSection");
            mSteel = steel;
        }
        public string SectionName => mShape.SectionName;
        public ShapeSource Source => mShape.Source;
        public double Area => mShape.Area;
        public IShapeGeometry DrawingGeometry => mShape.DrawingGeometry;
        public ISection BaseShape => mShape;
        public ISection CloneOfBaseShape() => mShape.CloneIfMutable();
        /// <summary>
        /// ParametricClone and DatabaseClone both return null when the base shape is not of the
        /// requested kind.
        /// </summary>
        public BaseParametricShape ParametricClone()
        {
            return CloneOfBaseShape() as BaseParametricShape;
        }
        public DB_Base DatabaseClone()
        {
            return CloneOfBaseShape() as DB_Base;
        }
        public Steel Steel => mSteel;
        /// <summary>
        /// The same version number brackets the shape and the steel; the reader consumes both
        /// copies through CheckVersion and DoubleCheckVersion.
        /// </summary>
        public void Write(BinaryWriter stream)
        {
            stream.Write(20180730);
            ISectionFactory.Write(stream, mShape);
            MaterialFactory.Write(stream, mSteel);
            stream.Write(20180730);
        }
        public ReinforcementSection(BinaryReader stream, ReadReference project)
        {
            int vers = ReadFile.CheckVersion(stream, "ReinforcementSection", 20180730);
            // Files older than this cutoff carry five leading fields, plus one boolean after the
            // shape. These are read and discarded so the stream stays aligned.
            if (vers < 20171026)
            {
                stream.ReadInt32();
                stream.ReadInt32();
                stream.ReadString();
                stream.ReadBoolean();
                stream.ReadBoolean();
            }
            mShape = ISectionFactory.Read(stream);
            if (vers < 20171026)
            {
                stream.ReadBoolean();
            }
            // Files written before the current version hold no steel record, so the project's
            // legacy reinforcement steel is used, or the default steel if that is null.
            if (vers >= 20180730)
            {
                mSteel = (Steel)MaterialFactory.Read(stream);
            }
            else
            {
                mSteel = project.LegacyReinforcement ?? DefaultSteelMaterial;
            }
            ReadFile.DoubleCheckVersion(stream, vers);
        }
    }
}
