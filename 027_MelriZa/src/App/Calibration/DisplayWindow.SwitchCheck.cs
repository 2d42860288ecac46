/*
 * Marks each check-box and radio-button control cached for this window as checked, by updating its
 * image and recording that state on the control.
 */
using VallaLin;

namespace App.Calibration
{
    internal partial class DisplayWindow
    {
        private const short WinTypeCheckBox = 2;
        private const short WinTypeRadioButton = 11;

        public void CheckAllSwitches()
        {
            foreach (CtrlWinClass ctrl in AppState.DisplayState.ControlCache[WindowIndex].Values)
            {
                // Controls of any other type match no case and are left unchanged.
                switch (ctrl.tipo)
                {
                    case WinTypeCheckBox:
                    case WinTypeRadioButton:
                        {
                            UpdateCommandImage(ctrl, ButtonCheckState.TButtonCheckOn);
                            ctrl.LastAssignedSwitchStatus = (sbyte)ButtonCheckState.TButtonCheckOn;
                            break;
                        }
                }
            }
        }
    }
}
