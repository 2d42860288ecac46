/*
 * Declares the types the ELVENOChart control works with, a worker that keeps the grid's live-value
 * cells in step with the series data, and a static helper library. MyThreadClass.Run loops on its
 * own thread. It reads figures from myControl.SeriesData and sends every grid read, write, row
 * count, refresh and cursor move to the control's thread through the delegates declared here. It
 * shares state with the control through fields such as backgroundValuesUpdater_is_active, PlayTask
 * and DoExitUpdateCurrentValuesWorkerNow, and reports its own state in
 * UpdateCurrentValuesWorkerStatus. ProjectLibrary holds process-wide static fields and helpers for
 * names, colours, Base64 text, time strings and 2-D array resizing.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Data;
using System.Drawing;
using GallaNor;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Controls;
using RemotableChartValueGetSetInterface;
using ElneTix;

using System.IO.Compression;



using DevComponents.DotNetBar.SuperGrid;

using LandaVik;
using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.Axes;
using LightningChartLib.WinForms.Charting.SeriesXY;
using LightningChartLib.WinForms.Charting.Titles;
using System.Linq;
using System.Runtime.Remoting;
using static ZentaRio.ProjectLibrary;
using System.Runtime.InteropServices;


namespace ZentaRio
{
    public partial class ELVENOChart : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// A plain pair of doubles; as a struct it is copied on assignment and when passed.
        /// </summary>
        private struct PointD
        {
            public double X, Y;

            public PointD(double X, double Y)
            {
                this.X = X;
                this.Y = Y;

            }
        }
        #region mym1.4 components
        /// <summary>
        /// These delegate types let the worker thread reach the grid through Control.Invoke; a cell
        /// is addressed by row index and a column name such as "GUIDC" or "Value1C", and reads
        /// return the cell value as object.
        /// </summary>
        public delegate void WriteGridFieldDelegate(int RowIndex, string FieldName, object Value);
        public delegate object ReadGridFieldDelegate(int RowIndex, string FieldName);
        public delegate int GridRowCountDelegate();
        public delegate void GridRefreshDelegate();




        public delegate int GetSeriesIndexFromGUIDDelegate(string GUID);



        public delegate void SetCursorXDelegate(double X);


        #region worker status enums
        /// <summary>
        /// Stored as an int in UpdateCurrentValuesWorkerStatus; Run sets RUNNING on entry and STILL
        /// after its loop ends.
        /// </summary>
        public enum WORKERSTATUS
        {
            STILL,
            BOOKED,
            RUNNING
        }
        #endregion
        #endregion

        public enum ChartMode
        {
            FILEMODE,
            OSCILLOSCOPEMODE
        }
    }
}
namespace ChartLayout
{
    /// <summary>
    /// Pairs a file name with its own copy of a DataSet.
    /// </summary>
    internal class DataSnapshot
    {
        // fields
        public string FileName;
        public DataSet DataCopy;

        // constructors
        public DataSnapshot(DataSet source, string fileName)
        {
            FileName = "";
            // DataSet.Copy copies both structure and rows, so later edits to source do not reach
            // DataCopy.
            DataCopy = new DataSet();
            DataCopy = source.Copy();
            FileName = fileName;
        }

    }
}
namespace ZentaRio
{
    /// <summary>
    /// Binds the worker to one chart control, plus the remote interface and shared-value object
    /// that receive cursor value 1; the constructor only stores the references.
    /// </summary>
    public class MyThreadClass
    {
        public MyThreadClass(ELVENOChart myControl_in, IRemotableChartValueGetSetInterface MyXGPServer_AC_in, ECTSharedChartingTooolChannelValueClass ECTSharedDataClassObj_in)
        {
            myControl = myControl_in;
            MyXGPServer_AC = MyXGPServer_AC_in;
            ECTSharedDataClassObj = ECTSharedDataClassObj_in;
        }

        // The method that will be called when the thread is started
        public void Run()
        {
            // Status turns RUNNING before the loop so the control can see the thread has started,
            // and goes back to STILL only once the exit flag breaks the loop.
            myControl.UpdateCurrentValuesWorkerStatus = (int)ELVENOChart.WORKERSTATUS.RUNNING;
            // Together with delayStartTime this makes the grid refresh run once per call to Run:
            // on the first pass at least 500 ms after start, while the control is visible and no
            // exit is asked.
            bool delayedSend = false;
            long delayStartTime = Environment.TickCount;
            while (true)
            {
                if (myControl.backgroundValuesUpdater_is_active)
                {
                    try
                    {

                        // The row count is fetched again through Invoke at each loop test, so rows
                        // changed on the UI thread during a pass move the bound. Any exception
                        // ends the pass at that row, and the empty catch lets the next tick start
                        // again from row 0.
                        for (int rowindex = 0; rowindex < (int)myControl.Invoke(myControl.myGridRowCountDelegate); rowindex++)
                        {
                            object GUID_Ob = myControl.Invoke(myControl.myGridReadDelegate, new object[] { rowindex, "GUIDC" });
                            // Rows whose GUID cell is null are skipped.
                            if (GUID_Ob != null)
                            {
                                string GUID = Convert.ToString(GUID_Ob);
                                string ChannelFactoryName = myControl.SeriesData.GetChannelFactoryName(GUID);
                                string DeviceName = myControl.SeriesData.GetDeviceName(GUID);
                                string ChannelName = myControl.SeriesData.GetIDSymbol(GUID);
                                string Format = myControl.SeriesData.GetFormat(GUID);
                                // Values are compared as text in the series' own format. For
                                // example, with format "0.00", both 1.234 and 1.2349 give "1.23",
                                // so the cell is not rewritten.
                                string Value1s = myControl.SeriesData.GetCurrentValues1(GUID).ToString(Format);
                                string Value2s = myControl.SeriesData.GetCurrentValues2(GUID).ToString(Format);
                                string Difference = myControl.SeriesData.GetDifferenceBetweenCursors(GUID).ToString(Format);

                                string AverageBetweenCursors = myControl.SeriesData.GetAverageBetweenCursors(GUID).ToString(Format);
                                string MinimumBetweenCursors = myControl.SeriesData.GetMinimumBetweenCursors(GUID).ToString(Format);
                                string MaximumBetweenCursors = myControl.SeriesData.GetMaximumBetweenCursors(GUID).ToString(Format);

                                // A cell is written when its text differs from the new text or is
                                // empty. Only a change of value 1 is also pushed to the shared
                                // channel-value object, and it is pushed as the raw double, so
                                // remote readers see it only when the formatted text changes.
                                if ((string)myControl.Invoke(myControl.myGridReadDelegate, new object[] { rowindex, "Value1C" }) != Value1s || (string)myControl.Invoke(myControl.myGridReadDelegate, new object[] { rowindex, "Value1C" }) == "")
                                {
                                    myControl.Invoke(myControl.myGridWriteDelegate, new object[] { rowindex, "Value1C", Value1s });
                                    ECTSharedDataClassObj.SetChartingToolChannelValue(MyXGPServer_AC, DeviceName, ChannelName, ChannelFactoryName, myControl.SeriesData.GetCurrentValues1(GUID));
                                }
                                if ((string)myControl.Invoke(myControl.myGridReadDelegate, new object[] { rowindex, "Value2C" }) != Value2s || (string)myControl.Invoke(myControl.myGridReadDelegate, new object[] { rowindex, "Value2C" }) == "")
                                {
                                    myControl.Invoke(myControl.myGridWriteDelegate, new object[] { rowindex, "Value2C", Value2s });
                                }
                                if ((string)myControl.Invoke(myControl.myGridReadDelegate, new object[] { rowindex, "DifferenceC" }) != Difference || (string)myControl.Invoke(myControl.myGridReadDelegate, new object[] { rowindex, "DifferenceC" }) == "")
                                {
                                    myControl.Invoke(myControl.myGridWriteDelegate, new object[] { rowindex, "DifferenceC", Difference });
                                }

                                if ((string)myControl.Invoke(myControl.myGridReadDelegate, new object[] { rowindex, "AverageBetweenCursorsC" }) != AverageBetweenCursors || (string)myControl.Invoke(myControl.myGridReadDelegate, new object[] { rowindex, "AverageBetweenCursorsC" }) == "")
                                {
                                    myControl.Invoke(myControl.myGridWriteDelegate, new object[] { rowindex, "AverageBetweenCursorsC", AverageBetweenCursors });
                                }
                                if ((string)myControl.Invoke(myControl.myGridReadDelegate, new object[] { rowindex, "MinimumBetweenCursorsC" }) != MinimumBetweenCursors || (string)myControl.Invoke(myControl.myGridReadDelegate, new object[] { rowindex, "MinimumBetweenCursorsC" }) == "")
                                {
                                    myControl.Invoke(myControl.myGridWriteDelegate, new object[] { rowindex, "MinimumBetweenCursorsC", MinimumBetweenCursors });
                                }
                                if ((string)myControl.Invoke(myControl.myGridReadDelegate, new object[] { rowindex, "MaximumBetweenCursorsC" }) != MaximumBetweenCursors || (string)myControl.Invoke(myControl.myGridReadDelegate, new object[] { rowindex, "MaximumBetweenCursorsC" }) == "")
                                {
                                    myControl.Invoke(myControl.myGridWriteDelegate, new object[] { rowindex, "MaximumBetweenCursorsC", MaximumBetweenCursors });
                                }
                            }
                        }

                    }
                    catch (Exception)
                    {
                    }
                    try
                    {
                        // The refresh is put in its own try, so a failure here does not stop the
                        // play step or the exit check below.
                        if (delayedSend == false && myControl.Visible && (Environment.TickCount - delayStartTime) > 500 && !myControl.DoExitUpdateCurrentValuesWorkerNow)
                        {
                            myControl.Invoke(myControl.myGridRefreshDelegate);
                            delayedSend = true;
                        }
                    }
                    catch
                    {

                    }
                }
                if (!myControl.DoExitUpdateCurrentValuesWorkerNow)
                {
                    // While PlayTask is set, the cursor moves in real time from PlayingStartX:
                    // with PlayingStartX 2.0 and 1500 ms since PlayingStartTime, X = 2.0 + 1.5 =
                    // 3.5.
                    if (myControl.PlayTask)
                    {
                        double X = myControl.PlayingStartX + (Environment.TickCount - myControl.PlayingStartTime) / 1000.0;
                        myControl.Invoke(myControl.mySetCursorXDelegate, new object[] { X });
                    }
                }

                // The loop keeps running even while backgroundValuesUpdater_is_active is false, so
                // play and exit still work. The 50 ms sleep limits updates to about 20 passes a
                // second.
                if (myControl.DoExitUpdateCurrentValuesWorkerNow)
                {
                    break;
                }
                System.Threading.Thread.Sleep(50);
            }
            myControl.UpdateCurrentValuesWorkerStatus = (int)ELVENOChart.WORKERSTATUS.STILL;
        }

        // Member variables
        ELVENOChart myControl;
        IRemotableChartValueGetSetInterface MyXGPServer_AC;
        ECTSharedChartingTooolChannelValueClass ECTSharedDataClassObj;
    }

    /// <summary>
    /// The sixteen series colours handed out in turn (ProjectLibrary.GetColorFromIndex), bright
    /// enough to stand on the black background.
    /// </summary>
    public static class DefaultColors
    {
        public static readonly Color[] SeriesForBlackBackground =
        {
            Color.Yellow, Color.Cyan, Color.Lime, Color.Magenta, Color.Orange, Color.DodgerBlue, Color.Red, Color.White,
            Color.Gold, Color.Aquamarine, Color.GreenYellow, Color.Violet, Color.Coral, Color.SkyBlue, Color.HotPink, Color.Silver
        };
    }

    public static class ProjectLibrary
    {
        public static int currentProcessPID;
        public static float screenBasedMultiplier = 1f;

        public static ECTSharedChartingTooolChannelValueClass ECTSharedDataClassObj;

        /// <summary>
        /// Meant for forms whose side and bottom borders share one width.
        /// </summary>
        public static int ActualTop(Form frm)
        {
            // The border is taken as half the width difference. For example, a width of 816 with a
            // client width of 800 gives a border of 8. A height of 639 with a client height of 600
            // then gives (639 - 600) - 16 = 23.
            int borderWidth = (frm.Width - frm.ClientSize.Width) / 2;
            return (frm.Height - frm.ClientSize.Height) - 2 * borderWidth;
        }

        public static IRemotableChartValueGetSetInterface MyRemotableInterfaceAC;
        public enum PropertyGroup
        {
            MAIN,
        }

        public enum PropertyItem
        {
            ChannelVisibility = 0,
            AxisVisibility = 1,
            Minimum_YAxis = 2,
            Maximum_YAxis = 3,
            FormatValue = 4,
            Segment = 5,
            Thickness = 6,
            LineType = 7,
            headerColumn = 100
        }

        public enum LINETYPES
        {
            LINE,
            LINE_STAIRS,
            LINE_STAIRS_INVERTED,
            LINE_STAIRS_MIDPOINT,
            AREA,
            AREA_STAIRS,
            AREA_STAIRS_INVERTED,
            AREA_STAIRS_MIDPOINT,
        }
        /// <summary>
        /// Empty names come back unchanged. Every character other than an ASCII letter, a digit or
        /// an underscore becomes "_", runs of underscores shrink to one, and a leading digit gets
        /// "I" in front. For example, "3 dB-level" becomes "3_dB_level" and then "I3_dB_level"; "a
        /// b" becomes "a_b".
        /// </summary>
        public static string DesNormalizzaNomeC(string Nome)
        {
            if (Nome == "")
                return Nome;
            string allowable = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_";

            Nome = Restringi_Input2C(Nome, allowable, "_");
            while (Nome.Contains("__"))
                Nome = Nome.Replace("__", "_");
            if ("0123456789".Contains(Nome.Substring(0, 1)))
            {
                Nome = "I" + Nome;
            }
            return Nome;
        }

        /// <summary>
        /// Works one UTF-16 unit at a time, keeping units found in angenommen and replacing the
        /// rest with ersatz, so a character outside the BMP becomes two replacements. An empty
        /// allowed set returns the input unchanged.
        /// </summary>
        private static string Restringi_Input2C(string txteingabe, string angenommen, string ersatz)
        {
            string s;
            StringBuilder t = new StringBuilder("");
            if (angenommen == "")
                return txteingabe;
            for (int i = 0; i <= txteingabe.Length - 1; i++)
            {
                s = txteingabe.Substring(i, 1);
                if (angenommen.Contains(s))
                {
                    t.Append(s);
                }
                else
                {
                    t.Append(ersatz);
                }
            }
            return t.ToString();
        }
        /// <summary>
        /// The test is strict, so a tolerance of 0 never reports equal; 1.0 and 1.05 with tolerance
        /// 0.1 are equal.
        /// </summary>
        public static bool DoubleAreEqual(double d1, double d2, double tolerance)
        {
            return Math.Abs(d1 - d2) < tolerance;
        }

        public static Color GetColorFromIndex(int index, CommonEnums.SIDE side)
        {
            // Colours repeat every 16 indexes: 17 gives 1, which is Cyan. The index must not be
            // below zero, since C# % keeps the sign and a negative remainder is outside the array.
            int progressiveIndex = index % 16;
            Color c = DefaultColors.SeriesForBlackBackground[progressiveIndex];
            // The compared side gets a darker shade of the same colour, so the two sides stay
            // paired but can be told apart.
            if (side == CommonEnums.SIDE.COMPARED)
            {
                c = ControlPaint.Dark(c, 50);
            }
            return c;

        }
        /// <summary>
        /// If the input is not valid Base64, the error is only printed and the input comes back
        /// unchanged, so callers cannot tell decoded text from text that was never encoded.
        /// </summary>
        public static string FromBase64(string Base64)
        {
            string plainText = Base64;
            try
            {
                byte[] textAsBytes = Convert.FromBase64String(Base64);
                plainText = System.Text.Encoding.UTF8.GetString(textAsBytes);

            }
            catch (Exception ee)
            {
                CommonModuleAC.SuperDebugPrint(ee.Message);
            }
            return plainText;

        }
        /// <summary>
        /// "Hi" encodes to "SGk=". The UTF-8 step runs outside the try, so a null argument throws
        /// to the caller.
        /// </summary>
        public static string ToBase64(string plainText)
        {

            byte[] d2 = System.Text.Encoding.UTF8.GetBytes(plainText);
            string Base64 = "";
            try
            {
                Base64 = Convert.ToBase64String(d2);
            }
            catch (Exception ee)
            {
                CommonModuleAC.SuperDebugPrint(ee.Message);
            }
            return Base64;
        }

        /// <summary>
        /// Returns true at the first row whose cell in that column is neither null nor empty text;
        /// a grid with no rows gives false.
        /// </summary>
        public static bool UsedColumn(DataGridView DataGrid, string ColumnName)
        {

            foreach (DataGridViewRow row in DataGrid.Rows)
            {
                if (row.Cells[ColumnName].Value != null && (string)row.Cells[ColumnName].Value != "")
                    return true;
            }
            return false;
        }
        /// <summary>
        /// The format follows the largest non-zero unit, and morethansec is true for a minute or
        /// more. For example, 90.5 s gives Minutes 1, so the text is "01:30.5" and the flag is
        /// true, while 0.25 s gives "00.25" and false. The F specifiers drop trailing zero digits
        /// of the fraction.
        /// </summary>
        public static string StringTimeFromSeconds(double seconds, ref bool morethansec)
        {
            TimeSpan time = TimeSpan.FromSeconds(seconds);
            string Vrest = "";
            morethansec = false;
            if (time.Days != 0)
            {
                Vrest = time.ToString(@"dd\ \ hh\:mm\:ss\.FFFFFFF");
                morethansec = true;
            }
            else if (time.Hours != 0)
            {
                Vrest = time.ToString(@"hh\:mm\:ss\.FFFFFFF");
                morethansec = true;
            }
            else if (time.Minutes != 0)
            {
                Vrest = time.ToString(@"mm\:ss\.FFFFFFF");
                morethansec = true;
            }
            else
            {
                Vrest = time.ToString(@"ss\.FFFFFFF");
            }
            return Vrest;
        }
        /// <summary>
        /// Copies each first-dimension slot's block of GetLength(1) elements from offset
        /// i*columnCount into offset i*newRoNum of the new array. For example, 2x3 to 3x5: elements
        /// [1,0..2] go from flat 3..5 to flat 5..7, which is newArray[1,0..2]. If the new array is
        /// smaller in either dimension, Array.Copy throws, false is returned and original is left
        /// as it was, since it is replaced only after every copy succeeds.
        /// </summary>
        public static bool ResizeArray<T>(ref T[,] original, int newCoNum, int newRoNum)
        {
            try
            {
                var newArray = new T[newCoNum, newRoNum];
                int columnCount = original.GetLength(1);
                int rowCount2 = newRoNum;
                for (int ubound = original.GetUpperBound(0), i = 0; i <= ubound; ++i)
                {
                    Array.Copy(original, i * columnCount, newArray, i * rowCount2, columnCount);
                }
                original = newArray;
                return true;
            }
            catch
            {
                return false;
            }
        }
    }

}
