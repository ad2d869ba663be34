using System.Collections.Generic;
using System.Linq;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    /// <summary>
    /// Tidying of the model that goes with an edit.
    /// </summary>
    public static class Utilities
    {
        /// <summary>
        /// Records the removal of every vertex that no area uses once the edit is done (the areas
        /// the change removes no longer count).
        /// </summary>
        public static void CleanUpVerts(Change change, IEnumerable<Area> areas, IEnumerable<Vertex> vertices)
        {
            var removed = change.Removed.ToList();
            var used = new HashSet<Vertex>(areas.Where(a => !removed.Contains(a))
                                                .SelectMany(a => a.Vertices.Append(a.Center))
                                                .Where(v => v != null));
            foreach (var v in vertices.Where(v => !used.Contains(v) && !removed.Contains(v)).ToList())
                change.Remove(v);
        }
    }
}
