// Stand-in for Nevron Chart for .NET: the pieces the displays program (027 MelriZa) adds to the chart model —
// panels with paint callbacks, watermarks (images placed over a chart), grid surface and area series, value axis
// markers, the 3D model-to-view transformation and the chart control's state and tools. They keep their data;
// NChartControl draws them simply.
using System;
using System.Collections.Generic;
using System.Drawing;
using Nevron.GraphicsCore;

namespace Nevron.Chart
{
    public class NPanelPaintEventArgs : EventArgs { }

    /// <summary>Called by the control around the painting of a panel.</summary>
    public class NPaintCallback
    {
        public virtual void OnBeforePaint(NPanel panel, NPanelPaintEventArgs e) { }
        public virtual void OnAfterPaint(NPanel panel, NPanelPaintEventArgs e) { }
    }

    /// <summary>The base of every panel of a chart control.</summary>
    public class NPanel
    {
        public NPaintCallback PaintCallback { get; set; }
    }

    public class NStandardFrameStyle { public NLength InnerBorderWidth { get; set; } = new NLength(0); public bool Visible { get; set; } = true; }

    /// <summary>An image placed at a location over the chart control.</summary>
    public partial class NWatermark : NDockPanel
    {
        public NFillStyle FillStyle { get; set; }
        public NPointL Location { get; set; } = new NPointL(new NLength(0), new NLength(0));
        public NStandardFrameStyle StandardFrameStyle { get; } = new NStandardFrameStyle();
    }

    /// <summary>A series of values on a grid of cells (a map seen in 3D).</summary>
    public partial class NGridSurfaceSeries : NSeries
    {
        public NGridSurfaceData Data { get; } = new NGridSurfaceData();
    }

    public partial class NGridSurfaceData
    {
        private double[,] values = new double[0, 0];
        public int GridSizeX => values.GetLength(0);
        public int GridSizeZ => values.GetLength(1);
        public void SetGridSize(int sizeX, int sizeZ) { values = new double[sizeX, sizeZ]; }
        public void SetValue(int x, int z, double value) { values[x, z] = value; }
        public double GetValue(int x, int z) { return values[x, z]; }
    }

    public class NAreaSeries : NLineSeries { }

    public class NAxisMarker : NAxisConstLine { }
    public class NValueAxisMarker : NAxisMarker { }


    public class NProjection
    {
        public float Rotation { get; set; }
        public float Elevation { get; set; }
        public void SetPredefinedProjection(PredefinedProjection p) { Kind = p; }
        public PredefinedProjection Kind { get; private set; }
    }

    /// <summary>Maps a point of the chart's model to the control's client area.</summary>
    public class NModel3DToViewTransformation
    {
        private readonly NChart chart;
        public NModel3DToViewTransformation(object context, NProjection projection) { }
        public NModel3DToViewTransformation(object context, NProjection projection, NChart chart) { this.chart = chart; }
        public bool Transform(NVector3DF model, ref NPointF view) { view.X = model.X + model.Z; view.Y = model.Y - model.Z; return true; }
    }
}

namespace Nevron.GraphicsCore
{
    public class NFillStyle { }

    public class NImageFillStyle : NFillStyle
    {
        public Image Image { get; }
        public NImageFillStyle(Image image) { Image = image; }
    }

    public struct NPointL
    {
        public NLength X, Y;
        public NPointL(NLength x, NLength y) { X = x; Y = y; }
    }

    public enum ShapeRenderingMode { None, HighSpeed, AntiAlias }
}

namespace Nevron.Chart.WinForm
{
    /// <summary>The saved state of a chart control (its panels); none is kept here.</summary>
    [Serializable]
    public class NState { }
}

namespace Nevron.Chart.Windows
{
    public class NTool { }
    public class NPanelSelectorTool : NTool { }
    public class NTrackballTool : NTool { }
}

namespace Nevron.Chart
{
    public partial class NLabel
    {
        public NLabel() { }
        public NLabel(string text) { Text = text; }
        public Nevron.GraphicsCore.NTextStyle TextStyle { get; set; } = new Nevron.GraphicsCore.NTextStyle();
    }

    /// <summary>The header labels of a chart control.</summary>
    public class NLabelCollection : List<NLabel>
    {
        public NLabel AddHeader(string text) { var l = new NLabel(text) { DockMode = PanelDockMode.Top }; Add(l); return l; }
        public NLabel Item(int index) => this[index];
    }

    public partial class NSeries
    {
        public string Name { get; set; } = "";
        public Nevron.GraphicsCore.NFillStyle FillStyle { get; set; }
    }

    public partial class NXYScatterSeries
    {
        /// <summary>Puts a data point at an index, growing the series as needed.</summary>
        public void StoreDataPoint(int index, NDataPoint point)
        {
            while (Values.Count <= index) { Values.Add(0); XValues.Add(0); }
            XValues[index] = point.X; Values[index] = point.Y;
        }
    }

    public class NScrollBar { public bool Visible { get; set; } }

    public partial class NAxis
    {
        public NScrollBar ScrollBar { get; } = new NScrollBar();
    }

    /// <summary>The view (shown range) of an axis.</summary>
    public abstract class NAxisView { public abstract NRange1DD GetViewRange(NRange1DD dataRange, bool inflate); }

    /// <summary>An axis's view until one is set: the range of its data.</summary>
    public class NContentAxisView : NAxisView
    {
        public override NRange1DD GetViewRange(NRange1DD dataRange, bool inflate) => dataRange;
    }

    public partial class NRangeAxisView
    {
        public override NRange1DD GetViewRange(NRange1DD dataRange, bool inflate) => Range;
    }

    public partial class NHitTestResult
    {
        public int SurfaceDataPointX { get; internal set; } = -1;
        public int SurfaceDataPointZ { get; internal set; } = -1;
    }

    public class NChartWall { public bool Visible { get; set; } = true; }

    public class NLightModel
    {
        public PredefinedLightModel Kind { get; private set; }
        public void SetPredefinedLightModel(PredefinedLightModel model) { Kind = model; }
    }

    public partial class NChart
    {
        private readonly Dictionary<ChartWallType, NChartWall> walls = new Dictionary<ChartWallType, NChartWall>();
        public NProjection Projection { get; } = new NProjection();
        public NLightModel LightModel { get; } = new NLightModel();
        public NChartWall Wall(ChartWallType type) { if (!walls.TryGetValue(type, out NChartWall w)) walls[type] = w = new NChartWall(); return w; }
    }

    public partial class NGridSurfaceSeries
    {
        /// <summary>The X and Z value of each grid column and row.</summary>
        public NDataSeriesDouble XValues { get; } = new NDataSeriesDouble();
        public NDataSeriesDouble ZValues { get; } = new NDataSeriesDouble();
    }

    public class NDataSeriesDouble : List<double>
    {
        public double GetDoubleValue(int index) => this[index];
    }

    public partial class NGridSurfaceData
    {
        public double GetDoubleValue(int x, int z) => GetValue(x, z);
    }

    public partial class NWatermark
    {
        public ContentAlignment ContentAlignment { get; set; }
        /// <summary>A point of the watermark's own view in its parent's coordinates (the same here).</summary>
        public Nevron.GraphicsCore.NPointF TransformViewPointToParent(Nevron.GraphicsCore.NPointF point) => point;
        public void BringToFront() { }
    }
}

namespace Nevron.Chart.WinForm
{
    public class NControlSettings { public Nevron.GraphicsCore.ShapeRenderingMode ShapeRenderingMode { get; set; } }

    public class NController { public List<Nevron.Chart.Windows.NTool> Tools { get; } = new List<Nevron.Chart.Windows.NTool>(); }

    public partial class NChartControl
    {
        public Nevron.Chart.NLabelCollection Labels { get; } = new Nevron.Chart.NLabelCollection();
        public Nevron.Chart.NWatermarkCollection Watermarks => new Nevron.Chart.NWatermarkCollection(Panels);
        public List<Nevron.Chart.NLegend> Legends { get; } = new List<Nevron.Chart.NLegend>();
        public NState State { get; set; }
        public bool AutoRefresh { get; set; }
        public NControlSettings Settings { get; } = new NControlSettings();
        public NController Controller { get; } = new NController();
    }
}

namespace Nevron.Chart
{
    public enum SeriesType { Line, Area, Bar, Point, GridSurface }

    /// <summary>The series of a chart; Add(SeriesType) makes a series of that kind.</summary>
    public class NSeriesCollection : List<NSeries>
    {
        public NSeries Add(SeriesType type)
        {
            NSeries s = type == SeriesType.Area ? new NAreaSeries() : type == SeriesType.GridSurface ? (NSeries)new NGridSurfaceSeries() : new NLineSeries();
            Add(s);
            return s;
        }
    }
}
