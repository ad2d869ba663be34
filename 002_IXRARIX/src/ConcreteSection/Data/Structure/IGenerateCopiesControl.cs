using System;
using System.Collections.Generic;
using IXRARIX.ConcreteSection.Data.Loads;

namespace IXRARIX.ConcreteSection.Data.Structure
{
    /// <summary>
    /// What the project asks of the copy dialog when it generates copies of model objects and
    /// loads, or copies loads to other service cases.
    /// </summary>
    public interface IGenerateCopiesControl
    {
        /// <summary>
        /// The service case shown now; loads of other cases are copied only when asked.
        /// </summary>
        ServiceCase ActiveLoadCase { get; }

        /// <summary>
        /// Asks the user how to copy the objects and loads; null when cancelled.
        /// </summary>
        CopyInformation CollectCopyInformation(IEnumerable<StructureObject> modelObjects, IEnumerable<Load> loads, bool loadsToOtherObjects);

        /// <summary>
        /// Lets the user pick names from fullList; selectionList holds the picked names. False when
        /// cancelled.
        /// </summary>
        bool UserSelect(IReadOnlyList<Object> fullList, List<String> selectionList, String listName);
    }
}
