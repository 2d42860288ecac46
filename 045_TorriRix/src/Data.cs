using System.Text;

namespace TorriRix
{
    /// <summary>DataTable expression helpers.</summary>
    public static class Data
    {
        /// <summary>
        /// The value made safe inside a quoted DataTable.Select/LIKE literal: a quote is doubled and
        /// the wildcard and bracket characters *, %, [ and ] are enclosed in brackets.
        /// </summary>
        public static string EscapeLikeValue(string value)
        {
            var sb = new StringBuilder(value.Length);
            foreach (char c in value)
            {
                if (c == '\'') sb.Append("''");
                else if (c == '*' || c == '%' || c == '[' || c == ']') sb.Append('[').Append(c).Append(']');
                else sb.Append(c);
            }
            return sb.ToString();
        }
    }
}
