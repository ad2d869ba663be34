namespace IXRARIX.ConcreteSection.Filters
{
    /// <summary>
    /// What a click in the model view draws or places. Stored by its number in the model filter.
    /// </summary>
    public enum DrawMode
    {
        DRAW_NOTHING,
        DRAW_AREAS,
        DRAW_RECTANGLE_BOUNDARY,
        DRAW_CIRCLE_BOUNDARY,
        DRAW_POLYGON_BOUNDARY,
        PLACE_REINFORCEMENT,
    }
}
