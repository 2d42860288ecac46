// Stand-in for LightningChart .NET (Arction LightningChart for WinForms, not served): a plain control that keeps its
// view, axes, series, cursors, bands and markers, solves values from the kept points and draws them simply with GDI+.
// Members as the parts (002 ZentaRio, 020 IxdeLio) call them.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using LightningChartLib.WinForms.Charting.Axes;
using LightningChartLib.WinForms.Charting.SeriesXY;
using LightningChartLib.WinForms.Charting.Titles;
using LightningChartLib.WinForms.Charting.Views.ViewXY;

namespace LightningChartLib.WinForms.Charting
{
    public enum AxisValueType { Number, Time, DateTime, MapCoordsDegrees, MapCoordsDegNESW, MapCoordsDMS, MapCoordsDMSNESW }
    public enum XAxisScrollMode { None, Scrolling, Stepping, Sweeping, Triggering }
    public enum XAxisAutoPlacement { AllBottom, AllTop, BottomThenTop, TopThenBottom, Off }
    public enum YAxisAutoPlacement { AllLeft, AllRight, LeftThenRight, RightThenLeft, Off }
    public enum YAxesLayout { Layered, Stacked, Segmented }
    public enum Shape { Rectangle, RoundedRectangle, Circle, Triangle, Cross, Bow, Star, Basic, CrossDiagonal }
    public enum LinePattern { Solid, Dash, Dot, DashDot, DashDotDot, SmallDot, Undefined }
    public enum LineAntialias { None, Normal }
    public enum LineAntiAliasingType { Off, QLAA, Normal }
    public enum Highlight { None, Simple, Blink }
    public enum RectFillStyle { None, ColorOnly, Bitmap }
    public enum GradientFill { Solid, Linear, Radial, Cylindrical }
    public enum AlignmentHorizontal { Left, Center, Right }
    public enum AlignmentVertical { Top, Center, Bottom }
    public enum ChartEventMarkerVerticalPosition { TopToLegend, Auto, BottomToLegend, AtYValue }
    public enum WheelZooming { Off, Horizontal, Vertical, HorizontalAndVertical }
    public enum RightToLeftZoomActionXY { ZoomOut, PopFromZoomStack, Fit }
    public enum UserInteractiveDeviceButtonAction { None, Zoom, Pan, UnzoomFit }
    public enum LineSeriesSolveStatus { OK, Success, NotFound, InvalidData, OutOfXRange }
    public enum RectangleZoomModeXY { Horizontal, Vertical, HorizontalAndVertical }

    /// <summary>A point of a line series.</summary>
    public struct SeriesPoint
    {
        public double X;
        public double Y;
        public object Tag;
        public SeriesPoint(double x, double y) { X = x; Y = y; Tag = null; }
        public SeriesPoint(double x, double y, object tag) { X = x; Y = y; Tag = tag; }
    }

    /// <summary>A point of an area series.</summary>
    public struct AreaSeriesPoint
    {
        public double X;
        public double Y;
        public AreaSeriesPoint(double x, double y) { X = x; Y = y; }
    }

    public struct PointIntXY
    {
        public int X;
        public int Y;
        public PointIntXY(int x, int y) { X = x; Y = y; }
    }

    public struct PointDoubleXY
    {
        public double X;
        public double Y;
        public PointDoubleXY(double x, double y) { X = x; Y = y; }
    }

    /// <summary>Result of solving a line series at an X value: the Y range of the points there.</summary>
    public class LineSeriesValueSolveResult
    {
        public LineSeriesSolveStatus SolveStatus = LineSeriesSolveStatus.NotFound;
        public double YMin;
        public double YMax;
        public int NearestDataPointIndex = -1;
    }

    /// <summary>Fill of a background: colours only.</summary>
    public class Fill
    {
        public Color Color { get; set; } = Color.White;
        public Color GradientColor { get; set; } = Color.White;
        public GradientFill GradientFill { get; set; } = GradientFill.Solid;
        public RectFillStyle Style { get; set; } = RectFillStyle.ColorOnly;
        public double GradientDirection { get; set; }
    }

    public class LineStyle
    {
        public Color Color { get; set; } = Color.Black;
        public float Width { get; set; } = 1;
        public LinePattern Pattern { get; set; } = LinePattern.Solid;
        public float PatternScale { get; set; } = 1;
        public LineAntialias AntiAliasing { get; set; } = LineAntialias.Normal;
        public LineStyle() { }
        public LineStyle(Color color, float width) { Color = color; Width = width; }
    }

    public class PointShapeStyleBase
    {
        public Shape Shape { get; set; } = Shape.Rectangle;
        public Color Color1 { get; set; } = Color.Black;
        public Color Color2 { get; set; } = Color.Black;
        public Color Color3 { get; set; } = Color.Black;
        public Color BorderColor { get; set; } = Color.Black;
        public float BorderWidth { get; set; } = 1;
        public int Height { get; set; } = 5;
        public int Width { get; set; } = 5;
        public float Angle { get; set; }
        public GradientFill GradientFill { get; set; } = GradientFill.Solid;
    }

    public class PointShapeStyle : PointShapeStyleBase { }

    /// <summary>A margin set of the graph area.</summary>
    public class ChartManager : Component2 { }

    /// <summary>Plain component base the chart manager stands on.</summary>
    public class Component2 : System.ComponentModel.Component { }

    /// <summary>The chart control: keeps the XY view and draws it.</summary>
    public class LightningChart : Control
    {
        private static string deploymentKey;
        private int updateLevel;

        /// <summary>The key is kept as given; the stand-in draws with or without it.</summary>
        public static void SetDeploymentKey(string key) { deploymentKey = key; }

        public ViewXY ViewXY { get; }
        public ChartTitle Title { get; } = new ChartTitle();
        public Fill Background { get; } = new Fill();
        public ChartManager ChartManager { get; set; }
        public OtherOptions Options { get; } = new OtherOptions();
        public ChartActiveView ActiveView { get; set; } = ChartActiveView.ViewXY;
        public bool IsUpdating => updateLevel > 0;

        public LightningChart()
        {
            DoubleBuffered = true;
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint, true);
            ViewXY = new ViewXY(this);
        }

        public void BeginUpdate() { updateLevel++; }

        public void EndUpdate()
        {
            if (updateLevel > 0) updateLevel--;
            if (updateLevel == 0) Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.Clear(Background.Color);
            ViewXY.Draw(e.Graphics, ClientRectangle);
        }
    }

    public enum ChartActiveView { ViewXY, View3D, ViewPolar, ViewSmith, ViewPie3D }

    public class OtherOptions
    {
        public bool DeviceLostWarning { get; set; }
        public bool ShowDebugData { get; set; }
    }
}

namespace LightningChartLib.WinForms.Charting.Titles
{
    public class TitleBase
    {
        public string Text { get; set; } = "";
        public bool Visible { get; set; } = true;
        public Color Color { get; set; } = Color.Black;
        public Font Font { get; set; } = SystemFonts.DefaultFont;
    }

    public class ChartTitle : TitleBase { }
    public class AxisXTitle : TitleBase { }
    public class AxisYTitle : TitleBase { }
    public class SeriesTitle : TitleBase { }
}
