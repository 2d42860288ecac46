namespace ZentaRio
{
    /// <summary>
    /// A channel's line type as kept in the channel table ("LineType") and chosen in the channel properties, in the
    /// order of that list (LINETYPES): lines 0-3, areas 4-7, each drawn straight, in steps, in steps held back to the
    /// previous sample, or in steps at the midpoint.
    /// </summary>
    public enum LineType
    {
        Line = 0,
        LineStairs = 1,
        LineStairsInverted = 2,
        LineStairsMidpoint = 3,
        Area = 4,
        AreaStairs = 5,
        AreaStairsInverted = 6,
        AreaStairsMidpoint = 7,
    }
}
