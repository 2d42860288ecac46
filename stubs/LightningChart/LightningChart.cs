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
    public enum YAxisAutoPlacement { AllLeft, AllRight, LeftThenRight, RightThenLeft, Off, None }
    public enum YAxesLayout { Layered, Stacked, Segmented, StackedSegmentsNoRange }
    public enum Shape { Rectangle, RoundedRectangle, Circle, Triangle, Cross, Bow, Star, Basic, CrossDiagonal, RightTriangle, Bitmap }
    public enum LinePattern { Solid, Dash, Dot, DashDot, DashDotDot, SmallDot, Undefined, None }
    public enum LineAntialias { None, Normal }
    public enum LineAntiAliasingType { Off, QLAA, Normal }
    public enum Highlight { None, Simple, Blink, Color }
    public enum RectFillStyle { None, ColorOnly, Bitmap }
    public enum GradientFill { Solid, Linear, Radial, Cylindrical }
    public enum AlignmentHorizontal { Left, Center, Right }
    public enum AlignmentVertical { Top, Center, Bottom }
    public enum ChartEventMarkerVerticalPosition { TopToLegend, Auto, BottomToLegend, AtYValue, TopOutsideGraph }
    public enum TextShadowStyle { Off, DropShadow, HighContrast }
    public enum YAxisTitleAlignmentVertical { Top, Center, Bottom }
    public enum AnnotationStyle { Rectangle, RoundedRectangle, Basic, Callout }
    public enum AnnotationXYSizing { Automatic, ScreenCoordinates, AxisValuesBoundaries }
    public enum CoordinateSystem { AxisValues, ScreenCoordinates, RelativeCoordinatesToTarget }
    public enum WheelZooming { Off, Horizontal, Vertical, HorizontalAndVertical }
    public enum RightToLeftZoomActionXY { ZoomOut, PopFromZoomStack, Fit, NoAction, Off = NoAction }
    public enum UserInteractiveDeviceButtonAction { None, Zoom, Pan, UnzoomFit, RectangleZoom }
    public enum LineSeriesSolveStatus { OK, NotFound, InvalidData, OutOfXRange, Success = OK }
    public enum RectangleZoomMode { AllDirections, Horizontal, Vertical }

    /// <summary>Base of the objects the user can move: keeps the caller's tag.</summary>
    public class UserInteractiveObjectInt
    {
        public object Tag { get; set; }
    }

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

    public partial struct PointIntXY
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
        public double NearestX;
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
        public double Width { get; set; } = 1;
        public LinePattern Pattern { get; set; } = LinePattern.Solid;
        public float PatternScale { get; set; } = 1;
        public LineAntialias AntiAliasing { get; set; } = LineAntialias.Normal;
        public LineStyle() { }
        public LineStyle(Color color, double width) { Color = color; Width = width; }
    }

    public class PointShapeStyleBase<T>
    {
        public T Shape { get; set; }
        public Color Color1 { get; set; } = Color.Black;
        public Color Color2 { get; set; } = Color.Black;
        public Color Color3 { get; set; } = Color.Black;
        public Color BorderColor { get; set; } = Color.Black;
        public double BorderWidth { get; set; } = 1;
        public double Height { get; set; } = 5;
        public double Width { get; set; } = 5;
        public double Angle { get; set; }
        public GradientFill GradientFill { get; set; } = GradientFill.Solid;
    }

    public class PointShapeStyle : PointShapeStyleBase<Shape> { }

    /// <summary>Colour blend used for series title fills: a share (percent) of the way from one colour to the other.</summary>
    public static class ChartTools
    {
        public static Color CalcGradient(Color from, Color to, double percent)
        {
            double t = percent / 100.0;
            int mix(int a, int b) => (int)Math.Round(a + (b - a) * t);
            return Color.FromArgb(mix(from.A, to.A), mix(from.R, to.R), mix(from.G, to.G), mix(from.B, to.B));
        }
    }

    public class BeforeRenderingEventArgs : EventArgs
    {
        public int Width { get; set; }
        public int Height { get; set; }
        public bool CancelRendering { get; set; }
    }

    public class RenderOptionsCommon
    {
        public uint AntiAliasLevel { get; set; }
        public LineAntiAliasingType LineAAType2D { get; set; } = LineAntiAliasingType.Normal;
    }

    /// <summary>A margin set of the graph area.</summary>
    public partial class ChartManager : Component2 { }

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
        public RenderOptionsCommon RenderOptions { get; } = new RenderOptionsCommon();

        public event EventHandler<BeforeRenderingEventArgs> BeforeRendering;

        internal bool RaiseBeforeRendering()
        {
            var e = new BeforeRenderingEventArgs { Width = ClientSize.Width, Height = ClientSize.Height };
            BeforeRendering?.Invoke(this, e);
            return !e.CancelRendering;
        }

        public void FullRepaint() { Invalidate(); Update(); }

        /// <summary>Draws the chart into a bitmap of the given size.</summary>
        public Bitmap CopyToBitmap(int width, int height)
        {
            var bmp = new Bitmap(Math.Max(1, width), Math.Max(1, height));
            using (Graphics g = Graphics.FromImage(bmp))
            {
                g.Clear(Background.Color);
                ViewXY.Draw(g, new Rectangle(0, 0, bmp.Width, bmp.Height));
            }
            return bmp;
        }

        /// <summary>Saves the chart as an image; the format follows the extension (PNG otherwise).</summary>
        public bool SaveToFile(string fileName)
        {
            using (Bitmap bmp = CopyToBitmap(ClientSize.Width, ClientSize.Height))
            {
                string ext = System.IO.Path.GetExtension(fileName).ToLowerInvariant();
                var fmt = ext == ".jpg" || ext == ".jpeg" ? System.Drawing.Imaging.ImageFormat.Jpeg : ext == ".bmp" ? System.Drawing.Imaging.ImageFormat.Bmp : System.Drawing.Imaging.ImageFormat.Png;
                bmp.Save(fileName, fmt);
            }
            return true;
        }

        public bool SaveToStream(System.IO.Stream stream, int width, int height)
        {
            using (Bitmap bmp = CopyToBitmap(width, height)) bmp.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
            return true;
        }

        /// <summary>Print preview of the chart as drawn now. With no printer installed (none is here under Mono), the page
        /// is printed to a file the user names: an A4 page at 100 dpi (PNG), the chart within one-inch margins.</summary>
        public void PrintPreview(string header, string footer, bool fitToPage)
        {
            if (System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count == 0)
            {
                using (var dlg = new SaveFileDialog { Title = "Print to file", Filter = "PNG (*.png)|*.png", DefaultExt = "png" })
                {
                    if (dlg.ShowDialog(FindForm()) != DialogResult.OK) return;
                    using (var page = new Bitmap(827, 1169))
                    using (Graphics g = Graphics.FromImage(page))
                    using (Bitmap bmp = CopyToBitmap(ClientSize.Width, ClientSize.Height))
                    {
                        g.Clear(Color.White);
                        // LightningChart shows its own print preview here; this branch writes the
                        // page to a file instead. 627 and 969 are the page's 827 by 1169 pixels
                        // less two 100-pixel margins. For example, with fitToPage a 1000 by 500
                        // chart scales by min(0.627, 1.938) = 0.627 and is drawn at 627 by 313.5.
                        float scale = fitToPage ? Math.Min(627f / bmp.Width, 969f / bmp.Height) : 1f;
                        g.DrawImage(bmp, 100, 100, bmp.Width * scale, bmp.Height * scale);
                        g.DrawString(header, Font, Brushes.Black, 100, 70);
                        g.DrawString(footer, Font, Brushes.Black, 100, 1079);
                        page.Save(dlg.FileName, System.Drawing.Imaging.ImageFormat.Png);
                    }
                }
                return;
            }
            using (var doc = new System.Drawing.Printing.PrintDocument())
            using (var dlg = new PrintPreviewDialog { Document = doc })
            {
                // On this path header, footer and fitToPage are ignored, and the chart is always
                // stretched into the printer's margin bounds. LightningChart's preview prints the
                // header and footer along with the chart.
                doc.PrintPage += (s, e) =>
                {
                    using (Bitmap bmp = CopyToBitmap(ClientSize.Width, ClientSize.Height))
                        e.Graphics.DrawImage(bmp, e.MarginBounds);
                };
                dlg.ShowDialog(FindForm());
            }
        }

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

        /// <summary>
        /// This draws on every paint, even between BeginUpdate and EndUpdate, because updateLevel
        /// is not checked here. LightningChart holds rendering until the last EndUpdate.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.Clear(Background.Color);
            ViewXY.Draw(e.Graphics, ClientRectangle);
        }

        // A left press on a cursor line takes the cursor (its MouseDown); it follows the mouse (its PositionChanged)
        // until the button is let go (its MouseUp, then MouseClick).
        private LineSeriesCursor draggedCursor;

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            draggedCursor = e.Button == MouseButtons.Left ? ViewXY.CursorAt(e.Location) : null;
            draggedCursor?.RaiseMouse(e, 0);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (draggedCursor != null) ViewXY.DragCursor(draggedCursor, e.X);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            LineSeriesCursor cursor = draggedCursor;
            draggedCursor = null;
            cursor?.RaiseMouse(e, 1);
            cursor?.RaiseMouse(e, 2);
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
    using System.Windows.Forms;
    public class TitleBase
    {
        public string Text { get; set; } = "";
        public bool Visible { get; set; } = true;
        public Color Color { get; set; } = Color.Black;
        public Font Font { get; set; } = SystemFonts.DefaultFont;
    }

    /// <summary>The chart's title; its MouseClick is raised by nothing here (the stand-in draws no title box).</summary>
    public class ChartTitle : TitleBase
    {
#pragma warning disable CS0067
        public event MouseEventHandler MouseClick;
#pragma warning restore CS0067
    }
    public class AxisXTitle : TitleBase { }
    public class AxisYTitle : TitleBase
    {
        public double Angle { get; set; }
        public int DistanceToAxis { get; set; }
        public YAxisTitleAlignmentVertical VerticalAlign { get; set; } = YAxisTitleAlignmentVertical.Center;
    }
    /// <summary>A series' title box: its text, fill and mouse events (raised by nothing here: the stand-in draws no titles).</summary>
    public class SeriesTitle : TitleBase
    {
        public Fill Fill { get; } = new Fill();
        public object Tag { get; set; }
        public AlignmentHorizontal HorizontalAlign { get; set; }
        public AlignmentVertical VerticalAlign { get; set; }
        public Highlight Highlight { get; set; }
        public bool AllowUserInteraction { get; set; } = true;
        public PointIntXY Offset { get; set; }
#pragma warning disable 67
        public event MouseEventHandler MouseDown;
        public event MouseEventHandler MouseUp;
        public event MouseEventHandler MouseOverOn;
        public event MouseEventHandler MouseOverOff;
#pragma warning restore 67
        public void ResetLocation() { Offset = new PointIntXY(0, 0); }
    }
}
