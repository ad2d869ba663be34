using IXRARIX.Core.Interfaces;

namespace IXRARIX.Data
{
    /// <summary>
    /// What every project object shows of itself: its project ID and its name.
    /// </summary>
    public interface IBaseData : IID
    {
        string Name { get; }
    }
}
