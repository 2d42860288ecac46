/*
 * Defines two ApplicationException types. NonCompliantException holds only a message, while
 * WriterException also keeps the node it was raised for and wraps an inner exception, exposing the
 * node read-only through Node.
 */
using System;

namespace bravelia.ASAP2
{
    public sealed class NonCompliantException : ApplicationException
    {
        internal NonCompliantException(string message)
            : base(message)
        {
        }
    }

    public sealed class WriterException : ApplicationException
    {
        private A2LNODE _node;

        public A2LNODE Node
        {
            get { return _node; }
        }

        internal WriterException(A2LNODE node, string message, Exception innerException)
            : base(message, innerException)
        {
            _node = node;
        }
    }
}
