/*
 * Exception thrown when a stream or file does not deserialize into a usable ODX root or has no
 * recognized model version.
 */
using System;

namespace bravelia.Diagnose.ODX
{
    public sealed class NonCompliantException : ApplicationException
    {
        #region constructors

        internal NonCompliantException(string message)
            : base(message)
        { }

        internal NonCompliantException(string message, Exception ex)
            : base(message, ex)
        { }

        #endregion constructors
    }
}
