/*
 * Extension helpers that prepare text for quoted output: one escapes double quotes, the other
 * turns line breaks into spaces. Both map null to an empty string.
 */
using System;

namespace lib_a2lgen_DN
{
    public static class StringExtensions
    {
        public static string ReplaceDoubleQuoteWithEscapeSequence(this string input)
        {
            if (input == null)
            {
                return "";
            }
            if (input.Contains("\""))
            {
                return input.Replace("\"", "\\\"");
            }
            return input;
        }

        public static string RemoveNewLine(this string stringToCheck)
        {
            if (stringToCheck == null)
            {
                return "";
            }
            // Each \r and each \n becomes its own space, so "a\r\nb" turns into "a  b".
            stringToCheck = stringToCheck.Replace("\n", " ").Replace("\r", " ");
            return stringToCheck;
        }
    }
}
