namespace IXRARIX.Data
{
    /// <summary>
    /// How a selection command changes one object's selected state.
    /// </summary>
    public enum SelectAction
    {
        Select,
        Unselect,
        Toggle
    }
}
