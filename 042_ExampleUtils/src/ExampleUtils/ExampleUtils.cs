/*
 * Applies a light, flat look to a LightningChart XY view: solid near-white chart and graph
 * backgrounds, a blue title, faint dark grid lines, black axis labels and plain legend boxes.
 * Before changing anything, SetLightFlatStyle records some of the chart's current background and
 * grid settings in one static snapshot, which each later call replaces. The MinorTicks argument
 * decides whether minor tick marks show on the X axes, the Y axes, both or neither.
 */
using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.Axes;
using System.Windows.Forms;
using System.Drawing;
using LightningChartLib.WinForms.Charting.Views.ViewXY;
using LightningChartLib.WinForms.Charting.SeriesXY;
using System.Drawing.Drawing2D;


namespace ExampleUtils
{
    public static class LightningChartGeneral
    {
        /// <summary>
        /// Holds the chart and graph background colors and gradients, plus the first X axis's major
        /// grid color and pattern, as they were when constructed.
        /// </summary>
        private class SavedChartState
        {
            public GradientFill SavedBackgroundGradient;
            public GradientFill SavedGraphGradient;
            public Color SavedBackgroundColor;
            public Color GraphBackgroundColor;
            public Color SavedMajorGridColor;
            public LinePattern SavedMajorGridPattern;

            public SavedChartState(LightningChart chart)
            {
                SavedBackgroundGradient = chart.Background.GradientFill;
                SavedBackgroundColor = chart.Background.Color;
                SavedGraphGradient = chart.ViewXY.GraphBackground.GradientFill;
                GraphBackgroundColor = chart.ViewXY.GraphBackground.Color;
                // Reads XAxes[0], so taking a snapshot needs at least one X axis on the chart.
                SavedMajorGridColor = chart.ViewXY.XAxes[0].MajorGrid.Color;
                SavedMajorGridPattern = chart.ViewXY.XAxes[0].MajorGrid.Pattern;
            }

        }

        /// <summary>
        /// Static and shared by all charts, so it keeps only the state of the chart styled most
        /// recently.
        /// </summary>
        private static SavedChartState originalChartParameters;

        static readonly Color defaultBackgroundColor = Color.FromArgb(0xFF, 250, 250, 250);
        static private readonly Color defaultGraphBackgrooundColor = Color.FromArgb(0xFF, 255, 255, 255);
        private static readonly Color defaultTitleColor = Color.FromArgb(0xFF, 6, 53, 252);
        /// <summary>
        /// An alpha of 50 out of 255 draws the grid as a faint gray over the white graph area
        /// rather than solid dark lines.
        /// </summary>
        private static readonly Color defaultMajorGridColor = Color.FromArgb(50, 20, 20, 20);
        private static readonly Color defaultMinorGridColor = Color.FromArgb(50, 20, 20, 20);
        private static readonly Color defaultAxisLabelsColor = Color.FromArgb(0xFF, 0x00, 0x00, 0x00);


        public static void SetLightFlatStyle(LightningChart chart, MinorTicks tickmarks = MinorTicks.None)
        {
            // Taken before any property is set, so the snapshot holds the values from before
            // styling.
            originalChartParameters = new SavedChartState(chart);
            chart.Background.Color = defaultBackgroundColor;
            chart.Background.GradientFill = GradientFill.Solid;
            chart.ViewXY.GraphBackground.Color = defaultGraphBackgrooundColor;
            chart.ViewXY.GraphBackground.GradientFill = GradientFill.Solid;
            chart.Title.Color = defaultTitleColor;

            // Both flags start false, so None hides minor ticks on every axis; OnlyY, for example,
            // leaves xTicks false and sets yTicks true.
            bool xTicks = false;
            bool yTicks = false;
            if (tickmarks == MinorTicks.Both)
            {
                xTicks = yTicks = true;
            }
            else if (tickmarks == MinorTicks.OnlyX)
            {
                xTicks = true;
            }
            else if (tickmarks == MinorTicks.OnlyY)
            {
                yTicks = true;
            }
            foreach (var item in chart.ViewXY.YAxes)
            {
                // Title, units and tick colors follow each axis's own AxisColor, so several Y axes
                // stay distinct while their grids share one color.
                item.Title.Color = item.AxisColor;
                item.Units.Color = item.AxisColor;
                item.MajorGrid.Color = defaultMajorGridColor;
                item.MinorGrid.Color = defaultMinorGridColor;
                item.MajorGrid.Pattern = LinePattern.Solid;
                // Tick lengths and the label gap are set only for Y axes; X axes keep their
                // current values.
                item.MinorDivTickStyle.LineLength = 4;
                item.MajorDivTickStyle.LineLength = 5;
                item.MinorDivTickStyle.Color = item.AxisColor;
                item.MajorDivTickStyle.Color = item.AxisColor;
                item.MinorDivTickStyle.Visible = yTicks;
                item.LabelsColor = defaultAxisLabelsColor;
                item.LabelTicksGap = 0;
            }
            foreach (var item in chart.ViewXY.XAxes)
            {
                item.MinorDivTickStyle.Color = item.AxisColor;
                item.MajorDivTickStyle.Color = item.AxisColor;
                item.MajorGrid.Color = defaultMajorGridColor;
                item.MinorGrid.Color = defaultMinorGridColor;
                item.MajorGrid.Pattern = LinePattern.Solid;
                item.LabelsColor = defaultAxisLabelsColor;
                item.MinorDivTickStyle.Visible = xTicks;
            }

            // The null check skips legend styling when the view returns no legend collection.
            if (chart.ViewXY.LegendBoxes != null)
            {
                foreach (var legend in chart.ViewXY.LegendBoxes)
                {
                    legend.BorderColor = defaultMajorGridColor;
                    legend.Fill.Color = defaultGraphBackgrooundColor;
                    legend.Fill.GradientColor = defaultGraphBackgrooundColor;
                    legend.Shadow.Visible = false;
                    legend.CheckBoxColor = defaultMajorGridColor;
                    legend.HighlightSeriesTitleColor = Color.FromArgb(255, 255, 0, 0);
                }
            }
        }

    }

    /// <summary>
    /// Chooses which axis directions show minor tick marks under SetLightFlatStyle.
    /// </summary>
    public enum MinorTicks
    {
        None,
        OnlyX,
        OnlyY,
        Both,
    }
}
