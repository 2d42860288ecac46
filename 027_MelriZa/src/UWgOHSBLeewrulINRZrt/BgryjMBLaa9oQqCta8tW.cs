using VallaLin;

namespace UWgOHSBLeewrulINRZrt
{
    internal partial class BgryjMBLaa9oQqCta8tW
    {
        private const short WinTypeCheckBox = 2;
        private const short WinTypeRadioButton = 11;

        /// <summary>
        /// Switches every check box and radio button of this window to the checked state; controls
        /// of any other type code are left untouched.
        /// </summary>
        public void dVoBkIpZF1T()
        {
            foreach (CtrlWinClass ctrl in od4W9eW8DBoQXwnCcXYh.ewl65hW8jJQR9h6C0Qmm.qgSWKXTYkWd[TKjBzYq02hE].Values)
            {
                var ctrlType = ctrl.tipo;
                switch (ctrlType)
                {
                    case WinTypeCheckBox:
                    case WinTypeRadioButton:
                        {
                            x7eBeIjyF0S(ctrl, AwcMHrWGjD99QBKOH2hX.TButtonCheckOn);
                            // The assigned state is recorded after it is applied, so the recorded
                            // state matches what the control shows.
                            ctrl.LastAssignedSwitchStatus = (sbyte)AwcMHrWGjD99QBKOH2hX.TButtonCheckOn;
                            break;
                        }
                }
            }
        }
    }
}
