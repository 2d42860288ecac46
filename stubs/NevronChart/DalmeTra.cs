// Stand-in for Nevron Chart for .NET, the pieces the calibration editor (034 DalmeTra) adds: the content panel a
// chart's labels and docked panels derive from (it can be hidden), and the predefined projections and light models
// (in the graphics core, as the editor names them) its 2D strip chart sets.
namespace Nevron.Chart
{
    public class NContentPanel : NPanel
    {
        public bool Visible { get; set; } = true;
    }
}

namespace Nevron.GraphicsCore
{
    public enum PredefinedProjection { Orthogonal, Perspective, OrthogonalElevated, Front = Orthogonal }
    public enum PredefinedLightModel { None, ShinyTopLeft, FrontTop45 }
}
