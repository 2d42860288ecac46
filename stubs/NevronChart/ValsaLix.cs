// Stand-in for Nevron Chart for .NET: the members the strip chart (013 ValsaLix) adds: the control's document a
// style sheet is applied to, and the hit data point whose parent node is its series.
namespace Nevron.Chart
{
    /// <summary>The chart document of a control.</summary>
    public class NDocument { }

    public partial class NStyleSheet
    {
        /// <summary>The simple drawing here has no styles that a sheet changes.</summary>
        public void Apply(NDocument document) { }
    }

    /// <summary>A hit data point; its parent node is the series that holds it.</summary>
    public class NDataPointNode
    {
        public NSeries ParentNode { get; }
        public NDataPointNode(NSeries series) { ParentNode = series; }
    }

    public partial class NHitTestResult
    {
        /// <summary>The hit element: a data point's node when ChartElement is DataPoint.</summary>
        public NDataPointNode Object { get; internal set; }
    }
}

namespace Nevron.Chart.WinForm
{
    public partial class NChartControl
    {
        public NDocument Document { get; } = new NDocument();
    }
}
