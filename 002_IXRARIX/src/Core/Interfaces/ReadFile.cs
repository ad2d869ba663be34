using System;
using System.IO;

namespace IXRARIX.Core.Interfaces
{
    /// <summary>
    /// Helpers for the version-stamped blocks of the binary project files. Each block starts and
    /// ends with the same version number, so a block read too short or too far is caught.
    /// </summary>
    public static class ReadFile
    {
        /// <summary>
        /// Reads the leading version stamp of a block and returns it. A stamp newer than
        /// currentVersion was written by a later program, which this one cannot read.
        /// </summary>
        public static int CheckVersion(BinaryReader stream, string blockName, int currentVersion)
        {
            int version = stream.ReadInt32();
            if (version <= 0 || version > currentVersion)
            {
                throw new InvalidDataException(string.Format("{0}: unknown file version {1} (this program reads up to {2}).", blockName, version, currentVersion));
            }
            return version;
        }

        /// <summary>
        /// Reads the trailing version stamp of a block and compares it with the leading one.
        /// </summary>
        public static void DoubleCheckVersion(BinaryReader stream, int version)
        {
            int trailer = stream.ReadInt32();
            if (trailer != version)
            {
                throw new InvalidDataException(string.Format("File block read error: version {0} ends with {1}.", version, trailer));
            }
        }

        /// <summary>
        /// Skips a block of the given number of bytes.
        /// </summary>
        public static void EatTheStream(BinaryReader stream, int byteCount)
        {
            if (stream.ReadBytes(byteCount).Length != byteCount)
            {
                throw new EndOfStreamException();
            }
        }

        /// <summary>
        /// Writes a marker saying whether obj is present, then obj itself through write.
        /// </summary>
        public static void WriteNull<T>(T obj, Action write, BinaryWriter stream) where T : class
        {
            stream.Write(obj != null);
            if (obj != null)
            {
                write();
            }
        }

        /// <summary>
        /// Reads what WriteNull wrote: null when the marker says nothing was saved, else the
        /// object that read returns.
        /// </summary>
        public static T ReadNull<T>(Func<T> read, BinaryReader stream) where T : class
        {
            return stream.ReadBoolean() ? read() : null;
        }
    }
}
