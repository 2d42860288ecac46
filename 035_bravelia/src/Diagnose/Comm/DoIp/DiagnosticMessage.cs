/*
 * Sealed RespBase subclass that adds no fields or behavior.
 */
namespace bravelia.Diagnose.Comm.DoIp
{
    public sealed class DiagnosticMessage : RespBase
    {
        #region Constructor

        public DiagnosticMessage()
        {
        }

        #endregion
    }
}
