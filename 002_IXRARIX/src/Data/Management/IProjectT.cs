using System.Collections.Generic;

namespace IXRARIX.Data.Management
{
    /// <summary>
    /// A project whose commands report their changes as TChange.
    /// </summary>
    public interface IProject<TChange> : IProject
    {
        TChange ChangeSelection(BaseData item, bool isCtrlKeyDown, bool isShiftKeyDown);
        TChange ChangeSelection(IEnumerable<BaseData> itemList, bool isCtrlKeyDown);
    }
}
