/*
 * Provides property-grid drop-downs and value parsing for A2L nodes. Each list is built by walking
 * up from the edited node (context.Instance, cast to A2LNODE) to its A2LPROJECT, and for units and
 * formats also to its A2LMODULE, so the instance must sit under them. The TCMeasurementRef and
 * TCNodeRef lists are dictionary keys plus a null entry. TCUnitRef and TCFormatRef merge values
 * from several sources through a Dictionary used as a set, and normalise typed text in
 * ConvertFrom. PropertySorter reorders the properties shown when an object is expanded.
 */
using System;
using System.CodeDom.Compiler;
using System.Linq;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections.Generic;
using System.Windows.Forms.Design;
using System.Numerics;
using System.Globalization;
using System.Linq.Expressions;
using bravelia.Helpers;
using bravelia.ASAP2.Properties;

namespace bravelia.ASAP2.Helpers {
	/// <summary>
	/// Drop-down of the keys of the project's MeasDict, with a null entry that clears the
	/// reference.
	/// </summary>
	public sealed class TCMeasurementRef : TypeConverter {
		#region Type converter overrides

		/// <summary>
		/// Exclusive, so the grid accepts only a listed name, unlike the unit and format
		/// converters, which allow free text.
		/// </summary>
		public override bool GetStandardValuesExclusive(ITypeDescriptorContext context) { return true; }

		public override bool GetStandardValuesSupported(ITypeDescriptorContext context) { return true; }

		public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context) {
			// The null is added before sorting, and the default string comparison puts null first,
			// so the clearing entry heads the list.
			List<string> values = new List<string>(((A2LNODE)context.Instance).getParent<A2LPROJECT>().MeasDict.Keys) { null };
			values.Sort();
			return new StandardValuesCollection(values.ToArray());
		}

		#endregion
	}

	/// <summary>
	///   type converter for unit reference in A2L file
	/// </summary>
	public sealed class TCUnitRef : TypeConverter {
		#region Type converter overrides
		/// <summary>
		/// Not exclusive, so a unit missing from the list can still be typed, and ConvertFrom
		/// passes it through.
		/// </summary>
		public override bool GetStandardValuesExclusive(ITypeDescriptorContext context) { return false; }

		public override bool GetStandardValuesSupported(ITypeDescriptorContext context) { return true; }

		public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context) {
			Dictionary<string, string> d = new Dictionary<string, string>();
			// The keys act as a set, so a unit found in several places is listed once. The empty
			// key gives a blank entry that sorts first.
			d[String.Empty] = null;

			A2LNODE instNode = (A2LNODE)context.Instance;
			foreach (var kvp in instNode.getParent<A2LPROJECT>().UnitDict) {
				string unitName = kvp.Value.Display;
				if (!String.IsNullOrEmpty(unitName))
					d[unitName] = null;
			}
			// Adds the unit of every conversion reference in the enclosing module. A
			// characteristic's axis units are gathered only when its own Unit is non-empty,
			// because that loop sits inside the check.
			foreach (A2LCONVERSION_REF convRef in instNode.getParent<A2LMODULE>().enumChildNodes<A2LCONVERSION_REF>()) {
				string unitName = convRef.Unit;
				if (!string.IsNullOrEmpty(unitName)) {
					d[unitName] = null;
					A2LCHARACTERISTIC characteristicRef = convRef as A2LCHARACTERISTIC;
					if (characteristicRef != null) {
						foreach (A2LAXIS_DESCR axisDescr in characteristicRef.enumChildNodes<A2LAXIS_DESCR>())
							if (!string.IsNullOrEmpty(axisDescr.Unit))
								d[axisDescr.Unit] = null;
					}
				}
			}
			List<string> l = new List<string>(d.Keys);
			l.Sort();
			return new StandardValuesCollection(l);
		}

		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) {
			if (sourceType == typeof(string))
				return true;
			return base.CanConvertFrom(context, sourceType);
		}

		/// <summary>
		/// Null, empty or non-string input becomes null, meaning no unit. Any other string is
		/// returned unchanged, without checking it against the list.
		/// </summary>
		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value) {
			string unit = value as string;
			if (String.IsNullOrEmpty(unit))
				return null;
			return unit;
		}
		#endregion
	}

	/// <summary>
	///   type converter for format string of conversion method
	/// </summary>
	public sealed class TCFormatRef : TypeConverter {
		#region Type converter overrides

		public override bool GetStandardValuesSupported(ITypeDescriptorContext context) { return true; }

		/// <summary>
		/// Merges the formats of every COMPU_METHOD in the project's CompDict with those of the
		/// module's conversion references. Duplicates collapse and the result is sorted.
		/// </summary>
		public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context) {
			Dictionary<string, string> d = new Dictionary<string, string>();
			A2LNODE instNode = (A2LNODE)context.Instance;
			foreach (var kvp in instNode.getParent<A2LPROJECT>().CompDict) {
				string format = kvp.Value.Format;
				if (!String.IsNullOrEmpty(format))
					d[format] = null;
			}
			foreach (A2LCONVERSION_REF convRef in instNode.getParent<A2LMODULE>().enumChildNodes<A2LCONVERSION_REF>()) {
				string format = convRef.Format;
				if (!String.IsNullOrEmpty(format))
					d[format] = null;
			}
			List<string> l = new List<string>(d.Keys);
			l.Sort();
			return new StandardValuesCollection(l);
		}

		public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) {
			if (sourceType == typeof(string))
				return true;
			return base.CanConvertFrom(context, sourceType);
		}

		/// <summary>
		/// Normalises typed text to one leading %, so "12" and "%12" both return "%12". Null or
		/// empty input gives null. A lone "%" leaves an empty string whose only part fails to
		/// parse, which throws FormatException.
		/// </summary>
		public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value) {
			string format = value as string;
			if (String.IsNullOrEmpty(format))
				return null;

			// accept % prefix
			if (format[0] == '%')
				format = format.Substring(1);

			// Lower-casing applies only to splitting and parsing, and the returned text keeps its
			// original case. One or two parts are allowed, each a non-negative integer, and a
			// third part throws.
			string[] formatSplits = format.ToLower().Split(A2LCONVERSION_REF.FMT_SEPARATORS);
			if (formatSplits.Length < 1 || formatSplits.Length > 2)
				throw new FormatException(Resources.strInvalidValueFormat);

			int nL;
			if (!int.TryParse(formatSplits[0], NumberStyles.Integer, CultureInfo.InvariantCulture, out nL) || nL < 0)
				throw new FormatException(Resources.strInvalidValueFormat);
			if (formatSplits.Length > 1 && (!int.TryParse(formatSplits[1], NumberStyles.Integer, CultureInfo.InvariantCulture, out nL) || nL < 0))
				throw new FormatException(Resources.strInvalidValueFormat);

			return "%" + format;
		}

		#endregion
	}

	/// <summary>
	/// Drop-down for a reference by name to one of the project's nodes; the extra null entry
	/// clears the reference.
	/// </summary>
	public abstract class TCNodeRef : TypeConverter {
		/// <summary>
		/// Each subclass returns the keys of one project dictionary. GetStandardValuesExclusive is
		/// not overridden, so the list is offered as suggestions and not enforced.
		/// </summary>
		protected abstract IEnumerable<string> getNames(A2LPROJECT project);

		public override bool GetStandardValuesSupported(ITypeDescriptorContext context) { return true; }

		public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context) {
			List<string> values = new List<string>(getNames(((A2LNODE)context.Instance).getParent<A2LPROJECT>())) { null };
			values.Sort();
			return new StandardValuesCollection(values.ToArray());
		}
	}

	/// <summary>
	///   type converter for the COMPU_METHOD reference of a conversion
	/// </summary>
	public sealed class TCConversionRef : TCNodeRef {
		protected override IEnumerable<string> getNames(A2LPROJECT project) => project.CompDict.Keys;
	}

	/// <summary>
	///   type converter for the TYPEDEF reference of an instance or structure component
	/// </summary>
	public sealed class TCTypedefRef : TCNodeRef {
		protected override IEnumerable<string> getNames(A2LPROJECT project) => project.TypeDefDict.Keys;
	}

	/// <summary>
	///   type converter for the inverse transformer reference
	/// </summary>
	public sealed class TCTransformerRef : TCNodeRef {
		protected override IEnumerable<string> getNames(A2LPROJECT project) => project.TransformerDict.Keys;
	}

	/// <summary>
	/// Expands an object in the property grid with its properties in declaration order.
	/// </summary>
	public sealed class PropertySorter : ExpandableObjectConverter {
		public override bool GetPropertiesSupported(ITypeDescriptorContext context) { return true; }

		public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, object value, Attribute[] attributes) {
			var order = value.GetType().GetProperties().Select(p => p.Name).ToList();
			// Ranks each descriptor by its name's index in the order Type.GetProperties returns. A
			// descriptor with no matching public property gets -1 and comes first. OrderBy is
			// stable, so ties keep TypeDescriptor's order.
			var props = TypeDescriptor.GetProperties(value, attributes).Cast<PropertyDescriptor>().OrderBy(p => order.IndexOf(p.Name));
			return new PropertyDescriptorCollection(props.ToArray());
		}
	}
}
