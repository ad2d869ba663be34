using System.Collections.Generic;

namespace IXRARIX.ConcreteSection.Data
{
    /// <summary>
    /// The loads of the project as the analysis and the reports read them.
    /// </summary>
    public interface IReadonlyLoadManager
    {
        /// <summary>
        /// What keeps the loads from being analysed.
        /// </summary>
        IEnumerable<string> Problems();
    }
}
