/*
 * Immutable programming options (clear mode, plus verify mode, type and value) fixed at
 * construction.
 */
using System;

namespace bravelia.Comm
{
    public sealed class XCPPrgParams
    {
        public readonly XCP.ProgramClearMode ClearMode;
        public readonly XCP.ProgramVerifyMode VerifyMode;
        public readonly UInt16 VerifyType;
        public readonly UInt32 VerifyValue;

        /// <summary>
        /// The defaults are absolute-access clearing and no verification, with verify type and
        /// value 0 unless given.
        /// </summary>
        public XCPPrgParams(
            XCP.ProgramClearMode clearMode = XCP.ProgramClearMode.AbsoluteAccess,
            XCP.ProgramVerifyMode verifyMode = XCP.ProgramVerifyMode.None,
            UInt16 verifyType = 0,
            UInt32 verifyValue = 0)
        {
            ClearMode = clearMode;
            VerifyMode = verifyMode;
            VerifyType = verifyType;
            VerifyValue = verifyValue;
        }
    }
}
