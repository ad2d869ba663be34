/*
 * Stores a material in a project stream and rebuilds it. Write puts a version marker, a steel
 * flag, the path, short name, modulus and strength, then the marker again, and Read takes them
 * back in that same order, so the two methods must change together.
 */
using System.IO;
using IXRARIX.Core.Interfaces;
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.Materials
{
    /// <summary>
    /// Writes a material into a project file in full, so a project opens the same even where the
    /// library differs.
    /// </summary>
    public static class MaterialFactory
    {
        public static void Write(BinaryWriter stream, BaseMaterial material)
        {
            stream.Write(20250801);
            // Any material that is not Steel is flagged false and read back as Concrete.
            stream.Write(material is Steel);
            stream.Write(material.Path);
            stream.Write(material.ShortName);
            stream.Write(material.E);
            stream.Write(material.Strength);
            stream.Write(20250801);
        }

        public static BaseMaterial Read(BinaryReader stream)
        {
            int version = ReadFile.CheckVersion(stream, "Material", 20250801);
            bool isSteel = stream.ReadBoolean();
            string path = stream.ReadString();
            string shortName = stream.ReadString();
            double e = stream.ReadDouble();
            double strength = stream.ReadDouble();
            ReadFile.DoubleCheckVersion(stream, version);
            return isSteel ? new Steel(path, shortName, e, strength) : new Concrete(path, shortName, e, strength);
        }
    }
}
