using System;

namespace IXRARIX.Data.Management
{
    /// <summary>
    /// What the project asks of a collection of its objects without knowing their type.
    /// </summary>
    public interface IManagingCollection
    {
        Type DataType { get; }

        /// <summary>
        /// The prefix of the names given to new objects.
        /// </summary>
        string NamePrefix { get; set; }

        int MaxNameIndex(string prefix);

        /// <summary>
        /// Null when every object, and every pair of objects, is valid; otherwise the first message.
        /// </summary>
        string IsValid();
    }
}
