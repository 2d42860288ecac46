/*
 * Type converters for the property grid. TCHexType shows integer properties as hex text and
 * converts typed text back to the property's own type. TCByteOrder lists an enum's members as the
 * drop-down choices and leaves out the zero member unless a subclass such as TCByteOrderWithNotSet
 * turns WithNotSet on.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Linq;

namespace bravelia.Helpers
{
    /// <summary>
    /// Shows an integer property as hex ("0x1A2B"); accepts hex or decimal input.
    /// </summary>
    public sealed class TCHexType : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
            => sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            if (!(value is string s))
                return base.ConvertFrom(context, culture, value);
            // Without a property descriptor the value is returned as a long. For a ulong target
            // the parsed long is cast to ulong before Convert.ChangeType, and a string target gets
            // the untrimmed input back.
            Type target = context?.PropertyDescriptor?.PropertyType ?? typeof(long);
            long v = Extensions.parse2IntVal(s.Trim());
            return target == typeof(string) ? (object)s : Convert.ChangeType(target == typeof(ulong) ? (object)(ulong)v : v, target, CultureInfo.InvariantCulture);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            // Any non-string value is formatted as upper-case hex with a 0x prefix, so 6699
            // becomes 0x1A2B.
            if (destinationType == typeof(string) && value != null && !(value is string))
                return string.Format("0x{0:X}", value);
            return base.ConvertTo(context, culture, value, destinationType);
        }
    }

    /// <summary>
    /// Offers the byte orders (big and little endian) of a BYTEORDER_TYPE property.
    /// </summary>
    public class TCByteOrder : EnumConverter
    {
        public TCByteOrder(Type type) : base(type) { }

        protected virtual bool WithNotSet => false;

        /// <summary>
        /// Distinct drops repeated values from enum members that share a number. The zero filter
        /// compares the numeric value, not the name.
        /// </summary>
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
            => new StandardValuesCollection(Enum.GetValues(EnumType).Cast<object>()
                .Where(x => WithNotSet || Convert.ToInt32(x) != 0).Distinct().ToArray());
    }

    /// <summary>
    /// As TCByteOrder, plus "not set" (the module's default applies).
    /// </summary>
    public sealed class TCByteOrderWithNotSet : TCByteOrder
    {
        public TCByteOrderWithNotSet(Type type) : base(type) { }

        protected override bool WithNotSet => true;
    }
}
