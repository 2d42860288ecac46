namespace ZentaRio
{
    /// <summary>
    /// A channel's line type as kept in the channel table ("LineType") and chosen in the channel properties, in the
    /// order of that list (LINETYPES): lines 0-3, areas 4-7. The code names each value in two generations.
    /// </summary>
    public enum LineType
    {
        Line = 0,
        LineSpline = 1, BRISATIXLine = 1,
        ConstantLine = 2, MonthlyLayer = 2,
        ConstantSpline = 3, BarChart = 3,
        Band = 4, FilledLine = 4,
        BandSpline = 5, BRISATIXArea = 5,
        Stick = 6, BRISATIXMonthlyLayer = 6,
        Column = 7, BRISATIXBarChart = 7,
    }
}
