/*
 * Scrolls a calibration editor's grid filter so a given Bp1 or Bp2 index is shown. Both methods
 * look up editor e in the application state and share one pattern: leave the view alone if m is
 * already displayed, step forward one position at a time when m lies past the first displayed
 * index, otherwise jump straight to m.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace BpGridLayout
{
    [StandardModule]
    internal sealed partial class CalibrationCommands
    {
        private static int lastIndex;
        private static System.Windows.Forms.Control lastControl;
        public static bool IsActive;
        private static bool isPending;
        private static long firstValue;
        private static long secondValue;
        private static long thirdValue;
        private static long fourthValue;

        static CalibrationCommands()
        {
            HcnVRQBIVDoKL6u9ZLtQ.fWepGuBItMUBKRTvL6al.H8kBbayq0Ms();
            CalibrationCommands.lastIndex = -1;
            CalibrationCommands.lastControl = null;
        }

        public static void EnsureBp1Displayed(int e, int m)
        {
            if (!App.State.ApplicationState.CalibrationEditors[e].Grid_Filter.GetBp1IsDisplayed(m))
            {
                // Stepping forward one position at a time stops at the first start position that
                // shows m, so the view moves no further than needed.
                if (m > App.State.ApplicationState.CalibrationEditors[e].Grid_Filter.GetFirstDisplayedBp1())
                {
                    int attempts = 0;
                    do
                    {
                        App.State.ApplicationState.CalibrationEditors[e].Grid_Filter.SetFirstDisplayedBp1(checked(App.State.ApplicationState.CalibrationEditors[e].Grid_Filter.GetFirstDisplayedBp1() + 1));
                        attempts = checked(attempts + 1);
                    }
                    while (!App.State.ApplicationState.CalibrationEditors[e].Grid_Filter.GetBp1IsDisplayed(m) & attempts < 100);
                }
                else
                {
                    // When m is at or before the first displayed index, setting it as the first
                    // index puts m at the start of the view.
                    App.State.ApplicationState.CalibrationEditors[e].Grid_Filter.SetFirstDisplayedBp1(m);
                }
            }
        }

        public static void EnsureBp2Displayed(int e, int m)
        {
            if (!App.State.ApplicationState.CalibrationEditors[e].Grid_Filter.GetBp2IsDisplayed(m))
            {
                // Same as the Bp1 case, using the Bp2 getters and setters.
                if (m > App.State.ApplicationState.CalibrationEditors[e].Grid_Filter.GetFirstDisplayedBp2())
                {
                    int attempts = 0;
                    do
                    {
                        App.State.ApplicationState.CalibrationEditors[e].Grid_Filter.SetFirstDisplayedBp2(checked(App.State.ApplicationState.CalibrationEditors[e].Grid_Filter.GetFirstDisplayedBp2() + 1));
                        attempts = checked(attempts + 1);
                    }
                    while (!App.State.ApplicationState.CalibrationEditors[e].Grid_Filter.GetBp2IsDisplayed(m) & attempts < 100);
                }
                else
                {
                    App.State.ApplicationState.CalibrationEditors[e].Grid_Filter.SetFirstDisplayedBp2(m);
                }
            }
        }
    }
}
