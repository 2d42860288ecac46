using System;


using LandaVik;

namespace ElneTix
{
    public static class StreamStaticClass
    {
        /// <summary>
        /// pointerBefore receives the position where the returned line starts. The line comes back
        /// trimmed.
        /// </summary>
        public static string superReadLine(this System.IO.StreamReader sr, ref long pointerBefore)
        {
            pointerBefore = StreamReaderExtensions.GetPosition(sr);

            string str = sr.ReadLine().Trim();

            if (pointerBefore < 10)// Only the first line may start with a byte order mark.
            {
                str = str.Trim(new char[] { '\uFEFF', '\u200B' }).Trim();
            }

            return str;
        }
    }
}
