/*
 * Carries a progress report from the parser: lines processed so far and the line count given as
 * the maximum.
 */
using System;

namespace bravelia.ASAP2
{
    public sealed class A2LParserProgressEventArgs : EventArgs
    {
        public readonly int LinesProcessed;
        public readonly int LinesMax;
        internal A2LParserProgressEventArgs(int linesProcessed, int linesMax)
        {
            LinesMax = linesMax;
            LinesProcessed = linesProcessed;
        }
    }
}
