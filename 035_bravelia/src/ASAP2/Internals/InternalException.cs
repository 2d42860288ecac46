/*
 * Exception type visible only inside this assembly, carrying just a message.
 */
using System;

namespace bravelia.ASAP2.Internals
{
    internal sealed class InternalException : ApplicationException
    {
        internal InternalException(string message)
            : base(message)
        {
        }
    }
}
