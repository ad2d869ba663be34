using System.Collections.Generic;

namespace IXRARIX.Data
{
    /// <summary>
    /// The edits that one command makes to objects of one type, applied together.
    /// </summary>
    public class ModificationSet<T> : List<ModificationPair<T>>
    {
    }
}
