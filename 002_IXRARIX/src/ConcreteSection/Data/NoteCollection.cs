/*
 * Keeps the project's sticky notes in a managed collection, giving new notes the SN prefix.
 */
using IXRARIX.Data.Management;

namespace IXRARIX.ConcreteSection.Data
{
    /// <summary>
    /// The notes of the project.
    /// </summary>
    public class NoteCollection : ManagingCollection<StickeyNote>
    {
        public NoteCollection()
            : base("Note")
        {
        }

        protected override string DefaultPrefix => "SN";

        /// <summary>
        /// Returning null means no pair of notes ever conflicts.
        /// </summary>
        protected override string Validate(StickeyNote iObject, StickeyNote jObject)
        {
            return null;
        }
    }
}
