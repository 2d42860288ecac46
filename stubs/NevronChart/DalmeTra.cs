// Stand-in for Nevron Chart for .NET, the pieces the calibration editor (034 DalmeTra) adds: the content panel a
// chart's labels and docked panels derive from (it can be hidden), and the predefined projections and light models
// (in the graphics core, as the editor names them) its 2D strip chart sets.
namespace Nevron.Chart
{
    public class NContentPanel : NPanel
    {
        public bool Visible { get; set; } = true;
    }

    /// <summary>A chart control's watermarks: its watermark panels, in the order they were added to its panels.</summary>
    public class NWatermarkCollection : System.Collections.Generic.IEnumerable<NWatermark>
    {
        private readonly System.Collections.Generic.List<NDockPanel> panels;
        public NWatermarkCollection(System.Collections.Generic.List<NDockPanel> panels) { this.panels = panels; }
        private System.Collections.Generic.List<NWatermark> Items => System.Linq.Enumerable.ToList(System.Linq.Enumerable.OfType<NWatermark>(panels));
        public int Count => Items.Count;
        [System.Runtime.CompilerServices.IndexerName("At")] public NWatermark this[int index] => Items[index];
        public NWatermark Item(int index) => Items[index];
        public void Add(NWatermark watermark) => panels.Add(watermark);
        public void RemoveAt(int index) => panels.Remove(Items[index]);
        public System.Collections.Generic.IEnumerator<NWatermark> GetEnumerator() => Items.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }
}

namespace Nevron.GraphicsCore
{
    public enum PredefinedProjection { Orthogonal, Perspective, OrthogonalElevated, Front = Orthogonal }
    public enum PredefinedLightModel { None, ShinyTopLeft, FrontTop45 }
}
