using System.Collections.Generic;

namespace ZentaRio
{
    /// <summary>
    /// The X ranges the chart was zoomed to, oldest first; the first is the full view set by Reset.
    /// </summary>
    public class ZoomHandlerClass
    {
        private readonly List<KeyValuePair<double, double>> zooms = new List<KeyValuePair<double, double>>();

        public void Reset(double min, double max)
        {
            zooms.Clear();
            zooms.Add(new KeyValuePair<double, double>(min, max));
        }

        public void AddZoom(double min, double max)
        {
            zooms.Add(new KeyValuePair<double, double>(min, max));
        }

        public int GetZoomCount()
        {
            return zooms.Count;
        }

        /// <summary>Drops the last range and gives the one before it, the range to go back to; the full view stays.</summary>
        public void RemoveLastZoom(ref double min, ref double max)
        {
            if (zooms.Count > 1) zooms.RemoveAt(zooms.Count - 1);
            if (zooms.Count == 0) return;
            min = zooms[zooms.Count - 1].Key;
            max = zooms[zooms.Count - 1].Value;
        }
    }
}
