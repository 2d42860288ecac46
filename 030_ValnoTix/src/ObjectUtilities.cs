/*
 * Turns loosely typed values, such as database fields, into plain .NET types without letting
 * exceptions escape. Each NotNull method returns a default (Unchecked, empty string, empty list,
 * zero or false) for null or DBNull, and falls back to that same default when its conversion
 * throws. PropertyList writes an object's public properties out as text.
 */
using System;
using System.Text;
using System.Reflection;
using System.Windows.Forms;
using System.Collections.Generic;

namespace ValnoTix
{
    public static class ObjectUtilities
    {
        public static string PropertyList(this object obj)
        {
            // Only public instance properties are read, and each becomes one "Name: value" line; a
            // null value prints as nothing after the colon.
            var props = obj.GetType().GetProperties();
            var sb = new StringBuilder();
            foreach (var p in props)
            {
                sb.AppendLine(p.Name + ": " + p.GetValue(obj, null));
            }
            return sb.ToString();
        }

        public static System.Windows.Forms.CheckState NotNullCheckState(object value)
        {
            //convert db value (typically a string) to value
            System.Windows.Forms.CheckState v = System.Windows.Forms.CheckState.Unchecked;

            if ((value == System.DBNull.Value) || (value == null))
            {
                return (v);
            }
            try
            {
                bool b;
                // Text that parses as a boolean ("true" or "False") maps straight to Checked or
                // Unchecked. Anything else is treated as a number, so 1 gives Checked and 2 gives
                // Indeterminate, while text like "abc" throws and the catch returns Unchecked.
                v = bool.TryParse(value.ToString(), out b) ? (b ? System.Windows.Forms.CheckState.Checked : System.Windows.Forms.CheckState.Unchecked) : (System.Windows.Forms.CheckState)Convert.ToInt32(value);
            }
            catch (System.Exception ex)
            {
                v = System.Windows.Forms.CheckState.Unchecked;
            }

            return v;
        }

        public static string NotNullString(object value)
        {
            //convert db value (typically a string) to value
            string v = "";

            if ((value == System.DBNull.Value) || (value == null))
            {
                return (v);
            }
            try
            {
                v = Convert.ToString(value);
            }
            catch (System.Exception ex)
            {
                v = "";
            }

            return v;
        }

        //typically for logging objects
        public static System.Collections.Generic.List<string> NotNullStringList(object value)
        {
            //convert db value (typically a string) to value
            System.Collections.Generic.List<string> v = new List<string>();

            if ((value == System.DBNull.Value) || (value == null))
            {
                return (v);
            }
            try
            {
                // This is a cast, not a conversion. A List<string> comes back as the same
                // instance, and any other type throws InvalidCastException, which yields a new
                // empty list.
                v = (System.Collections.Generic.List<string>)value;
            }
            catch (System.Exception ex)
            {
                v = new List<string>();
            }

            return v;
        }

        public static int NotNullInt32(object value)
        {
            //convert db value (typically a string) to value
            int v = 0;

            if ((value == System.DBNull.Value) || (value == null))
            {
                return (v);
            }
            try
            {
                // A string such as "42" parses to 42, and a double rounds to the nearest even
                // integer (2.5 gives 2). Unparsable or out-of-range input falls back to zero.
                v = Convert.ToInt32(value);
            }
            catch (System.Exception ex)
            {
                v = 0;
            }

            return v;
        }

        public static bool NotNullBoolean(object value)
        {
            //remember about Convert.ToBoolean(1) which is = true!!!!
            //convert db value (typically a string) to value
            bool v = false;

            if ((value == System.DBNull.Value) || (value == null))
            {
                return (v);
            }
            try
            {
                // Numbers convert with nonzero as true, but a string must read "true" or "false".
                // So the string "1" throws and yields false.
                v = Convert.ToBoolean(value);
            }
            catch (System.Exception ex)
            {
                v = false;
            }
            return v;
        }
        
    }
}
