using System.Collections.Generic;

namespace IXRARIX.Data
{
    /// <summary>
    /// What a deleted or modified object tells the project about the objects that depend on it:
    /// those that must go with it, those that changed with it and those it left invalid.
    /// </summary>
    public class NotificationResult
    {
        public List<BaseData> ObserversToRemove { get; } = new List<BaseData>();
        public List<BaseData> ModifiedObservers { get; } = new List<BaseData>();
        public List<BaseData> BrokenObservers { get; } = new List<BaseData>();
    }
}
