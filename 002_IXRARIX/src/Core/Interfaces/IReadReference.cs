using System.IO;

namespace IXRARIX.Core.Interfaces
{
    /// <summary>
    /// Resolves the object IDs written in a project file to the objects already read, and collects
    /// the errors and warnings met while reading.
    /// </summary>
    public interface IReadReference
    {
        /// <summary>
        /// Registers an object that was read, so later references to its ID resolve to it.
        /// </summary>
        void SetObject(IID obj);

        T FindObjectByID<T>(int objectID) where T : class, IID;

        /// <summary>
        /// Reads an ID from the stream and resolves it.
        /// </summary>
        T ReadProjectID<T>(BinaryReader stream) where T : class, IID;

        void SetError(string errorMsg);

        string FirstError { get; }

        void SetWarning(string msg);

        string FirstWarning { get; }
    }
}
