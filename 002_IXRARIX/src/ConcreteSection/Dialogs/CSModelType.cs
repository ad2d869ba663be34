namespace IXRARIX.ConcreteSection.Dialogs
{
    /// <summary>
    /// The quick shapes a new section can start from.
    /// </summary>
    public enum CSModelType
    {
        Rectangle,
        Tee,
        Spandrel,
        Circle,
        Wall,
        EncasedRectangle,
        EncasedCircle,
    }
}
