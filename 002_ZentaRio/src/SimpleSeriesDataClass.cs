/*
 * Holds the settings and figures for one data series as a plain record with no behaviour of its
 * own. The constructor copies its arguments into public fields and sets one extra field to -1.
 * Because every field is public and writable, any code holding an instance can change values after
 * construction without going through the constructor.
 */
using System.Drawing;
using ElneTix;

namespace ZentaRio;

public class SimpleSeriesDataClass
{
    public int OriginalPartIndex;

    public CommonEnums.SIDE Side;

    public int ZeroBasedSegment;

    public string ChannelFactoryName;

    public string ChannelDisplayName;

    public string DeviceName;

    public string IDSymbol;

    public string Unit;

    public string Format;

    public int EFIID;

    public int Size;

    public double Gain1;

    public double Offset1;

    public double Gain2;

    public double Offset2;

    public double Gain3;

    public double Offset3;

    public bool Signed;

    public bool IsFloat;

    public double Minimum;

    public double Maximum;

    public double MinimumValue;

    public double MaximumValue;

    public bool SamplingRateIsVariable;

    public double AverageSamplingRate;

    public double MinimumSamplingRate;

    public double MaximumSamplingRate;

    public double xValues_First;

    public double xValues_Last;

    public int xValues_Count;

    public int LinePenWidth;

    public int LineType;

    public bool Managed;

    public bool SeriesVisible;

    public bool AxisVisible;

    public Color SeriesColor;

    public string formula;

    public double CurrentValues1;

    public int CurrentValues1XIndex;

    public double CurrentValues2;

    public int CurrentValues2XIndex;

    public double MinimumBetweenCursors;

    public int MinimumBetweenCursorsIndex;

    public double MaximumBetweenCursors;

    public int MaximumBetweenCursorsIndex;

    public double AverageBetweenCursors;

    public double DifferenceBetweenCursors;

    public int temporarySeriesIndex;

    /// <summary>
    /// The assignment is positional, with no validation, so null strings stay null and out-of-range
    /// numbers are stored unchanged. Many neighbouring parameters share the type double or int, so
    /// passing two of them in swapped order still compiles and silently fills the wrong fields.
    /// </summary>
    public SimpleSeriesDataClass(int OriginalPartIndex, CommonEnums.SIDE Side, int ZeroBasedSegment, string ChannelFactoryName, string ChannelDisplayName, string DeviceName, string IDSymbol, string Unit, string Format, int EFIID, int Size, double G1, double O1, double G2, double O2, double G3, double O3, bool Signed, bool IsFloat, double Minimum, double Maximum, double MinimumValue, double MaximumValue, bool VariableSamplingRate, double AverageSamplingRate, double MinimumSamplingRate, double MaximumSamplingRate, double xValues_First, double xValues_Last, int xValues_Count, int LinePenWidth, int LineType, bool Managed, bool SeriesVisible, bool AxisVisible, Color SeriesColor, string formula, double CurrentValues1, int CurrentValues1XIndex, double CurrentValues2, int CurrentValues2XIndex, double MinimumBetweenCursors, int MinimumBetweenCursorsIndex, double MaximumBetweenCursors, int MaximumBetweenCursorsIndex, double AverageBetweenCursors, double DifferenceBetweenCursors)
    {
        this.OriginalPartIndex = OriginalPartIndex;
        this.Side = Side;
        this.ZeroBasedSegment = ZeroBasedSegment;
        this.ChannelFactoryName = ChannelFactoryName;
        this.ChannelDisplayName = ChannelDisplayName;
        this.DeviceName = DeviceName;
        this.IDSymbol = IDSymbol;
        this.Unit = Unit;
        this.Format = Format;
        this.EFIID = EFIID;
        this.Size = Size;
        // The short parameter names G1, O1, G2, O2, G3 and O3 fill Gain1 through Offset3 pairwise
        // in that order. No arithmetic is done with them here.
        this.Gain1 = G1;
        this.Offset1 = O1;
        this.Gain2 = G2;
        this.Offset2 = O2;
        this.Gain3 = G3;
        this.Offset3 = O3;
        this.Signed = Signed;
        this.IsFloat = IsFloat;
        // Minimum and Maximum are separate fields from MinimumValue and MaximumValue, and each is
        // filled from its own argument. Nothing here relates the two pairs or checks that a
        // minimum is below its maximum.
        this.Minimum = Minimum;
        this.Maximum = Maximum;
        this.MinimumValue = MinimumValue;
        this.MaximumValue = MaximumValue;
        // The parameter VariableSamplingRate fills SamplingRateIsVariable. This is one of the few
        // places where the parameter and field names differ.
        this.SamplingRateIsVariable = VariableSamplingRate;
        this.AverageSamplingRate = AverageSamplingRate;
        this.MinimumSamplingRate = MinimumSamplingRate;
        this.MaximumSamplingRate = MaximumSamplingRate;
        // The first value, last value and count are stored as given. Nothing checks that they
        // agree with each other or that the count is non-negative.
        this.xValues_First = xValues_First;
        this.xValues_Last = xValues_Last;
        this.xValues_Count = xValues_Count;
        this.LinePenWidth = LinePenWidth;
        this.LineType = LineType;
        this.Managed = Managed;
        this.SeriesVisible = SeriesVisible;
        this.AxisVisible = AxisVisible;
        this.SeriesColor = SeriesColor;
        this.formula = formula;
        // Each cursor value is stored next to its own index field. Callers must pass them in
        // matching pairs, value then index.
        this.CurrentValues1 = CurrentValues1;
        this.CurrentValues1XIndex = CurrentValues1XIndex;
        this.CurrentValues2 = CurrentValues2;
        this.CurrentValues2XIndex = CurrentValues2XIndex;
        this.MinimumBetweenCursors = MinimumBetweenCursors;
        this.MinimumBetweenCursorsIndex = MinimumBetweenCursorsIndex;
        this.MaximumBetweenCursors = MaximumBetweenCursors;
        this.MaximumBetweenCursorsIndex = MaximumBetweenCursorsIndex;
        this.AverageBetweenCursors = AverageBetweenCursors;
        this.DifferenceBetweenCursors = DifferenceBetweenCursors;
        // This is the only field not taken from an argument, so every new instance starts with
        // temporarySeriesIndex set to -1 until other code assigns it.
        this.temporarySeriesIndex = -1;
    }
}
