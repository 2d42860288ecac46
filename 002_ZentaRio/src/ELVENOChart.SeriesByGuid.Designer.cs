using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.Titles;
   

namespace ZentaRio {
	public partial class ELVENOChart
	{
		private int FindPointLineSeriesIndex(LightningChart chart, string guid)
		{
			int result = -1;
			for (int i = 0; i < chart.ViewXY.PointLineSeries.Count; i++)
			{
				if ((string)chart.ViewXY.PointLineSeries[i].Tag == guid)
				{
					result = i;
					SeriesData.SetTemporarySeriesIndex(guid, result);
					break;
				}
			}
			return result;
		}

		private int GetCachedAreaSeriesIndex(LightningChart chart, string guid)
		{
			int num = SeriesData.GetTemporarySeriesIndex(guid);
			if (num < 0)
			{
				num = FindAreaSeriesIndex(chart, guid);
			}
			return num;
		}

		private int FindAreaSeriesIndex(LightningChart chart, string guid)
		{
			int result = -1;
			for (int i = 0; i < chart.ViewXY.AreaSeries.Count; i++)
			{
                if ((string)chart.ViewXY.AreaSeries[i].Tag == guid)
                {
                    result = i;
                    SeriesData.SetTemporarySeriesIndex(guid, result);
                    break;
                }
            }
            return result;
        }

        private void SetLineWidth(string guid, int width)
        {
            int num = SeriesData.GetLineType(guid);
			switch (num)
			{
			case 0:
			case 1:
			case 2:
			case 3:
			{
				int num2 = GetSeriesIndex(mainChart, guid);
				if (num2 >= 0 &&
				    mainChart.ViewXY.PointLineSeries[num2].LineStyle.Width != (double)width)
				{
					mainChart.ViewXY.PointLineSeries[num2].LineStyle.Width = (double)width;
					mainChart.ViewXY.PointLineSeries[num2].PointStyle.Width = (double)(width + 1);
					mainChart.ViewXY.PointLineSeries[num2].PointStyle.Height = (double)(width + 1);
				}
				num2 = GetSeriesIndex(overviewChart, guid);
				if (num2 >= 0 &&
				    overviewChart.ViewXY.PointLineSeries[num2].LineStyle.Width != (double)width)
				{
					overviewChart.ViewXY.PointLineSeries[num2].LineStyle.Width = (double)width;
					overviewChart.ViewXY.PointLineSeries[num2].PointStyle.Width = (double)(width + 1);
					overviewChart.ViewXY.PointLineSeries[num2].PointStyle.Height = (double)(width + 1);
					return;
				}
				break;
			}
			case 4:
			case 5:
			case 6:
			case 7:
			{
				int num2 = GetCachedAreaSeriesIndex(mainChart, guid);
				if (num2 >= 0 &&
				    mainChart.ViewXY.AreaSeries[num2].LineStyle.Width != (double)width)
				{
					mainChart.ViewXY.AreaSeries[num2].LineStyle.Width = (double)width;
				}
				num2 = GetCachedAreaSeriesIndex(overviewChart, guid);
				if (num2 >= 0 &&
				    overviewChart.ViewXY.AreaSeries[num2].LineStyle.Width != (double)width)
				{
					overviewChart.ViewXY.AreaSeries[num2].LineStyle.Width = (double)width;
				}
				break;
			}
			}
		}

		private void SetLineColor(string guid, Color color)
		{
            int num = SeriesData.GetLineType(guid);
			switch (num)
			{
			case 0:
			case 1:
			case 2:
			case 3:
			{
				int num2 = GetSeriesIndex(mainChart, guid);
                    if (num2 >= 0 &&
                        mainChart.ViewXY.PointLineSeries[num2].LineStyle.Color != color)
                    {
                        mainChart.ViewXY.PointLineSeries[num2].LineStyle.Color = color;
                        mainChart.ViewXY.PointLineSeries[num2].PointStyle.Color1 = color;
                        mainChart.ViewXY.PointLineSeries[num2].PointStyle.Color2 = color;
                        mainChart.ViewXY.PointLineSeries[num2].PointStyle.Color3 = color;
                        int num3 = GetAssignYAxisIndex(mainChart, guid);
                        if (num3 >= 0)
                        {
                            mainChart.ViewXY.YAxes[num3].AxisColor = color;
                        }
                    }
                    num2 = GetSeriesIndex(overviewChart, guid);
                    if (num2 >= 0 &&
                        overviewChart.ViewXY.PointLineSeries[num2].LineStyle.Color != color)
                    {
                        overviewChart.ViewXY.PointLineSeries[num2].LineStyle.Color = color;
                        overviewChart.ViewXY.PointLineSeries[num2].PointStyle.Color1 = color;
                        overviewChart.ViewXY.PointLineSeries[num2].PointStyle.Color2 = color;
                        overviewChart.ViewXY.PointLineSeries[num2].PointStyle.Color3 = color;
                        int num3 = GetAssignYAxisIndex(overviewChart, guid);
                        if (num3 >= 0)
                        {
                            overviewChart.ViewXY.YAxes[num3].AxisColor = color;
                        }
                    }
                    break;
            }
			case 4:
			case 5:
			case 6:
			case 7:
			{
				int num2 = GetCachedAreaSeriesIndex(mainChart, guid);
                    if (num2 >= 0 &&
                        mainChart.ViewXY.AreaSeries[num2].LineStyle.Color != color)
                    {
                        mainChart.ViewXY.AreaSeries[num2].LineStyle.Color = color;
                        mainChart.ViewXY.AreaSeries[num2].Fill.Color = ChartTools.CalcGradient(
                            Color.FromArgb(200, Color.White), Color.FromArgb(200, color), 50.0);
                        mainChart.ViewXY.AreaSeries[num2].Fill.GradientColor = ChartTools.CalcGradient(
                            Color.FromArgb(200, Color.Black), Color.FromArgb(200, color), 50.0);
                        int num3 = GetAssignYAxisIndex(mainChart, guid);
                        if (num3 >= 0)
                        {
                            mainChart.ViewXY.YAxes[num3].AxisColor = color;
                        }
                    }
                    num2 = GetCachedAreaSeriesIndex(overviewChart, guid);
                    if (num2 >= 0 &&
                        overviewChart.ViewXY.AreaSeries[num2].LineStyle.Color != color)
                    {
                        overviewChart.ViewXY.AreaSeries[num2].LineStyle.Color = color;
                        overviewChart.ViewXY.AreaSeries[num2].Fill.Color = ChartTools.CalcGradient(
                            Color.FromArgb(200, Color.White), Color.FromArgb(200, color), 50.0);
                        overviewChart.ViewXY.AreaSeries[num2].Fill.GradientColor = ChartTools.CalcGradient(
                            Color.FromArgb(200, Color.Black), Color.FromArgb(200, color), 50.0);
                        int num3 = GetAssignYAxisIndex(overviewChart, guid);
                        if (num3 >= 0)
                        {
                            overviewChart.ViewXY.YAxes[num3].AxisColor = color;
                        }
                    }
                    break;
            }
			}
		}

		public double GetXValueFromGUID(LightningChart lochart, string GUIDs, int index)
        {
			double result = 0.0;
            int num = SeriesData.GetLineType(GUIDs);
			switch (num)
			{
			case 0:
			case 1:
			case 2:
			case 3:
			{
				int num2 = GetSeriesIndex(lochart, GUIDs);
                    if (num2 >= 0)
                    {
                        return lochart.ViewXY.PointLineSeries[num2].Points[index].X;
                    }
                    break;
                }
			case 4:
			case 5:
			case 6:
			case 7:
			{
				int num2 = GetCachedAreaSeriesIndex(lochart, GUIDs);
				if (num2 >= 0)
				{
					return lochart.ViewXY.AreaSeries[num2].Points[index].X;
				}
				break;
			}
			}
			return result;
		}

		public double[] GetChartXValuesFromGUID(LightningChart lochart, string GUIDs)
		{
			double[] array = new double[0];
            int num = SeriesData.GetLineType(GUIDs);
			switch (num)
			{
			case 0:
			case 1:
			case 2:
			case 3:
			{
				int num2 = GetSeriesIndex(lochart, GUIDs);
                    if (num2 >= 0)
                    {
                        array = lochart.ViewXY.PointLineSeries[num2].GetXValues();
                    }
                    break;
                }
			case 4:
			case 5:
			case 6:
			case 7:
			{
				int num2 = GetCachedAreaSeriesIndex(lochart, GUIDs);
				if (num2 >= 0)
				{
					Array.Resize<double>(ref array, lochart.ViewXY.AreaSeries[num2].Points.Length);
					double[] source = lochart.ViewXY.AreaSeries[num2].Points.Select((AreaSeriesPoint x) => x.X).ToArray<double>();
					array = source.ToArray<double>();
				}
				break;
			}
			}
			return array;
		}

		public double GetYValueFromGUID(LightningChart lochart, string GUIDs, int index)
		{
			double result = 0.0;
			if (index >= 0)
			{
				int num = SeriesData.GetLineType(GUIDs);
				switch (num)
				{
				case 0:
				case 1:
				case 2:
				case 3:
				{
					int num2 = GetSeriesIndex(lochart, GUIDs);
					if (num2 >= 0 &&
					    index < lochart.ViewXY.PointLineSeries[num2].Points.Length)
					{
						return lochart.ViewXY.PointLineSeries[num2].Points[index].Y;
					}
					break;
				}
				case 4:
				case 5:
				case 6:
				case 7:
				{
					int num2 = GetCachedAreaSeriesIndex(lochart, GUIDs);
					if (num2 >= 0 &&
					    index < lochart.ViewXY.AreaSeries[num2].Points.Length)
					{
						return lochart.ViewXY.AreaSeries[num2].Points[index].Y;
					}
					break;
				}
				}
			}
			return result;
		}

		public double[] GetYValuesFromGUID(LightningChart lochart, string GUIDs)
		{
			return GetYValuesFromGUID(lochart, GUIDs, -1, -1);
        }

        public double[] GetYValuesFromGUID(LightningChart lochart, string GUIDs, int indmin, int indmax)
        {
            double[] array = new double[0];
            int num = SeriesData.GetLineType(GUIDs);
            switch (num)
            {
                case 0:
                case 1:
                case 2:
                case 3:
                    {
                        int num2 = GetSeriesIndex(lochart, GUIDs);
                        if (num2 >= 0)
                        {
                            if (indmin == -1 || indmax == -1)
                                return lochart.ViewXY.PointLineSeries[num2].GetYValues();
                            if (indmin > indmax)
                            {
                                int m = indmin;
                                indmin = indmax;
                                indmax = m;
                            }
                            Array.Resize(ref array, indmax - indmin + 1);
                            Array.Copy(lochart.ViewXY.PointLineSeries[num2].GetYValues(), indmin, array, 0, indmax - indmin + 1);
                            return array;
                        }
                        break;
                    }
                case 4:
                case 5:
                case 6:
                case 7:
                    {
                        int num2 = GetCachedAreaSeriesIndex(lochart, GUIDs);
                        if (num2 >= 0)
                        {
                            if (indmin == -1 || indmax == -1)
                            {
                                indmin = 0;
                                indmax = lochart.ViewXY.AreaSeries[num2].Points.Length - 1;
                            }
                            else if (indmin > indmax)
                            {
                                int m = indmin;
                                indmin = indmax;
                                indmax = m;
                            }
                            Array.Resize(ref array, indmax - indmin + 1);
                            double[] source = new double[0];
                            Array.Resize(ref source, lochart.ViewXY.AreaSeries[num2].Points.Length);
                            source = lochart.ViewXY.AreaSeries[num2].Points.Select((AreaSeriesPoint x) => x.Y).ToArray<double>();
                            Array.Copy(source, indmin, array, 0, indmax - indmin + 1);
                            return array;
                        }
                        break;
                    }
            }
            return array;
        }

        public LightningChartLib.WinForms.Charting.Axes.AxisY GetAssignYAxisFromMainChartGUID(string GUIDs)
		{
			LightningChartLib.WinForms.Charting.Axes.AxisY result = null;
			int num = GetAssignYAxisIndex(mainChart, GUIDs);
			if (num >= 0)
			{
				result = mainChart.ViewXY.YAxes[num];
			}
			return result;
		}

		private int GetAssignYAxisIndex(LightningChart chart, string guid)
		{
			int num = SeriesData.GetLineType(guid);
			switch (num)
			{
			case 0:
			case 1:
			case 2:
			case 3:
			{
				int num2 = GetSeriesIndex(chart, guid);
				if (num2 < 0)
				{
					break;
				}
				return chart.ViewXY.PointLineSeries[num2].AssignYAxisIndex;
			}
			case 4:
			case 5:
			case 6:
			case 7:
			{
				int num2 = GetCachedAreaSeriesIndex(chart, guid);
				if (num2 >= 0)
				{
					return chart.ViewXY.AreaSeries[num2].AssignYAxisIndex;
				}
				break;
			}
			}
			return -1;
		}

		public bool RemoveSeriesFromMainChartGUIDsString(string GUIDs)
		{
			return RemoveSeriesFromChart(mainChart, GUIDs);
		}

		private bool RemoveSeriesFromChart(LightningChart chart, string guid)
		{
			bool result = false;
			int num = SeriesData.GetLineType(guid);
			switch (num)
			{
			case 0:
			case 1:
			case 2:
			case 3:
			{
				int num2 = FindPointLineSeriesIndex(chart, guid);
				if (num2 >= 0)
				{
					chart.ViewXY.PointLineSeries.RemoveAt(num2);
					result = true;
				}
				break;
			}
			case 4:
			case 5:
			case 6:
			case 7:
			{
				int num2 = FindAreaSeriesIndex(chart, guid);
				if (num2 >= 0)
				{
					chart.ViewXY.AreaSeries.RemoveAt(num2);
					result = true;
				}
				break;
			}
			}
			SeriesData.ResetTemporarySeriesIndexes();
			return result;
		}

		private Color GetSeriesColor(LightningChart chart, string guid)
		{
			int num = SeriesData.GetLineType(guid);
			switch (num)
			{
			case 0:
			case 1:
			case 2:
			case 3:
			{
				int num2 = GetSeriesIndex(chart, guid);
				if (num2 >= 0)
				{
					return chart.ViewXY.PointLineSeries[num2].LineStyle.Color;
				}
				break;
			}
			case 4:
			case 5:
			case 6:
			case 7:
			{
				int num2 = GetCachedAreaSeriesIndex(chart, guid);
				if (num2 >= 0)
				{
					return chart.ViewXY.AreaSeries[num2].LineStyle.Color;
				}
				break;
			}
			}
			return Color.Black;
		}

		private bool GetSeriesVisible(LightningChart chart, string guid)
		{
			int num = SeriesData.GetLineType(guid);
			switch (num)
			{
			case 0:
			case 1:
			case 2:
			case 3:
			{
				int num2 = GetSeriesIndex(chart, guid);
				if (num2 >= 0)
				{
					return chart.ViewXY.PointLineSeries[num2].Visible;
				}
				break;
			}
			case 4:
			case 5:
			case 6:
			case 7:
			{
				int num2 = GetCachedAreaSeriesIndex(chart, guid);
				if (num2 >= 0)
				{
					return chart.ViewXY.AreaSeries[num2].Visible;
				}
				break;
			}
			}
			return false;
		}

		private void SetSeriesVisible(LightningChart chart, string guid, bool visible)
		{
			int num = SeriesData.GetLineType(guid);
			switch (num)
			{
			case 0:
			case 1:
			case 2:
			case 3:
			{
				int num2 = GetSeriesIndex(chart, guid);
				if (num2 >= 0 &&
				    chart.ViewXY.PointLineSeries[num2].Visible != visible)
				{
					chart.ViewXY.PointLineSeries[num2].Visible = visible;
					return;
				}
				break;
			}
			case 4:
			case 5:
			case 6:
			case 7:
			{
                    int num2 = GetCachedAreaSeriesIndex(chart, guid);
                    if (num2 >= 0 &&
                        chart.ViewXY.AreaSeries[num2].Visible != visible)
                    {
                        chart.ViewXY.AreaSeries[num2].Visible = visible;
                    }
                    break;
			}
			}
		}

		private SeriesTitle GetSeriesTitle(string guid)
		{
			int num = SeriesData.GetLineType(guid);
			switch (num)
			{
			case 0:
			case 1:
			case 2:
			case 3:
			{
				int num2 = GetSeriesIndex(mainChart, guid);
				if (num2 >= 0)
				{
					return mainChart.ViewXY.PointLineSeries[num2].Title;
				}
				break;
			}
			case 4:
			case 5:
			case 6:
			case 7:
			{
				int num2 = GetCachedAreaSeriesIndex(mainChart, guid);
				if (num2 >= 0)
				{
					return mainChart.ViewXY.AreaSeries[num2].Title;
				}
				break;
			}
			}
			return new SeriesTitle();
		}
	}
}
