/*
 * Converts between integer raw values and text labels using a table sorted by raw value, and reads
 * and writes that table as a COMPU_VTAB block. parseParameterList fills Verbs from the tokens
 * after the first three. writeNode writes the pair count, then the pairs in ascending key order,
 * then an optional default. toPhysical and toRaw look values up in either direction, and
 * tryOptimize uses equalVerbs to find an earlier table in a collection with the same pairs and
 * default.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using System.ComponentModel;

using bravelia.Helpers;
using bravelia.ASAP2.Helpers;
using bravelia.ASAP2.Properties;

namespace bravelia.ASAP2
{
	/// <summary>
	/// COMPU_VTAB
	/// </summary>
	public sealed class A2LCOMPU_VTAB : A2LCOMPU_TAB_BASE
	{
		#region NamedVariables

		/// <summary>
		/// SortedList keeps keys unique and ascending, which fixes the order in which pairs are
		/// written and makes toRaw return the lowest key for a label that appears under several
		/// keys.
		/// </summary>
		SortedList<long, string> _Verbs;

		#endregion

		#region Constructor

		/// <summary>
		/// Initializes a new instance of the <see cref="A2LCOMPU_VTAB"/> class.
		/// </summary>
		public A2LCOMPU_VTAB()
			: base()
		{
            _Verbs = new SortedList<long, string>();
            Type = A2LType.COMPU_VTAB;
        }

        /// <summary>
        /// Copy constructor
        /// </summary>
		public A2LCOMPU_VTAB(A2LCOMPU_VTAB node, A2LNODE parent)
            : base(node, parent)
        {
            _Verbs = new SortedList<long, string>();
            // Replaces the list created on the line above with a copy of the source's pairs, so
            // later edits to one node don't reach the other.
            Verbs = new SortedList<long, string>(node.Verbs);
		}

		#endregion

		#region IA2LWriter

		internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
		{
			try
			{
				writeBase(wr);

				string line = getContextIndent(this, true);
				writeValue(wr, line, null, Verbs.Count.ToString());
				foreach (var dic in Verbs)
					write(wr, line, true, dic.Key.ToString(System.Globalization.CultureInfo.InvariantCulture), escapeStr(dic.Value));

				if (!string.IsNullOrEmpty(DefaultValue))
					write(wr, line, true, A2LC_DefaultValue, DefaultValue);
			}
			catch (Exception ex)
			{
				throw new WriterException(this, string.Empty, ex);
			}
			finally
			{
				// Sits in finally, so the base part of the node is written even when the body
				// above throws.
				base.writeNode(wr, major, minor, filteredNodes);
			}
		}

		#endregion

		#region IA2LNode

        /// <summary>
        /// Tables match when their counts, defaults and every label agree under the given
        /// comparison. Because the counts are equal and every key of this table must be found in
        /// the other, the two key sets are identical.
        /// </summary>
        bool equalVerbs(A2LCOMPU_VTAB other, StringComparison comparison)
        {
            if (Verbs.Count != other.Verbs.Count)
                return false;
            if (String.Compare(DefaultValue, other.DefaultValue, comparison) != 0)
                return false;

            foreach (var key in Verbs)
            {
                string v;
                if (!other.Verbs.TryGetValue(key.Key, out v))
                    return false;

                if (String.Compare(key.Value, v, comparison) != 0)
                    return false;
            }
            return true;
        }

        #endregion

        #region Other

        /// <summary>
        /// Walks the collection in its enumeration order and returns false on reaching this table's
        /// own entry, so only entries enumerated before it can match. The first matching entry sets
        /// equalDecl to its key and returns true; otherwise equalDecl stays null.
        /// </summary>
        internal bool tryOptimize(IDictionary<string, A2LCOMPU_VTAB> col, StringComparison comparison, out string equalDecl)
        {
            equalDecl = null;

            foreach (var entry in col)
            {
                if (entry.Value == this)
                    return equalDecl != null;

                if (equalVerbs(entry.Value, comparison))
                {
                    equalDecl = entry.Key;
                    return true;
                }
            }
            return false;
        }

        #endregion

        #region IA2LNode

        internal A2LCOMPU_VTAB(int startLine)
            : base(startLine)
        {
            _Verbs = new SortedList<long, string>();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Raw values with their verbal representations.
        /// </summary>
        [Category("Data")]
        [XmlIgnore]
        public SortedList<long, string> Verbs
        {
            get { return _Verbs; }
            set { _Verbs = value; }
        }

        /// <summary>
        /// Serializable proxy for the verbs.
        /// </summary>
        [Browsable(false)]
        public DictionaryProxy<long, string> Verbs_
        {
            get { return new DictionaryProxy<long, string>(Verbs); }
            set { value.getDict(Verbs); }
        }

        #endregion

        #region IA2LNode

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            base.parseParameterList(parser, ref parameterList, startIndex);
            // Skips the three parameters starting at startIndex; the token after them is the
            // declared number of pairs.
            int nIndex = startIndex + 3;
            long count = parameterList[nIndex++].parse2IntVal();
            while (nIndex < parameterList.Count)
            {
                string par = parameterList[nIndex++];
                if (par == A2LC_DefaultValue)
                    DefaultValue = parameterList[nIndex++].unescapeStr();
                else
                {
                    // Decimal raw values are rounded half away from zero to a key, so 2.5 gives
                    // key 3 and -2.5 gives key -3.
                    long key = Convert.ToInt64(Math.Round(par.parse2DoubleVal(false), 0, MidpointRounding.AwayFromZero));
                    string verb = parameterList[nIndex++].unescapeStr();
                    // A repeated key keeps its first label and reports an error; the dropped pair
                    // then also makes the count check below warn.
                    if (Verbs.ContainsKey(key))
                        parser.onParserMessage(new ParserEventArgs(this, MessageType.Error, string.Format(Resources.strVerbAlreadyExisting, key)));
                    else
                        Verbs[key] = verb;
                }
            }
            if (Verbs.Count != count)
                parser.onParserMessage(new ParserEventArgs(this, MessageType.Warning, string.Format(Resources.strNumberValuePairsInvalid, count, Verbs.Count)));
            return true;
        }

        #endregion

        #region Conversion

        /// <summary>
        /// Converts a raw value into its verbal representation.
        /// </summary>
        public string toPhysical(double rawValue)
        {
            string verb;
            // NaN is skipped because Convert.ToInt64 cannot convert it. Other values are rounded
            // to the nearest integer with ties to even, so 2.5 looks up key 2 and 3.5 looks up key
            // 4.
            if (!double.IsNaN(rawValue) && Verbs.TryGetValue(Convert.ToInt64(rawValue), out verb))
                return verb;
            // Without a matching key the default label is returned, and without a default the
            // number itself, formatted for the current culture.
            if (!string.IsNullOrEmpty(DefaultValue))
                return DefaultValue;
            return rawValue.ToString();
        }

        /// <summary>
        /// Converts a verbal representation into its raw value.
        /// </summary>
        public double toRaw(string strValue)
        {
            if (string.IsNullOrEmpty(strValue))
                return 0;
            // The match is exact and case-sensitive, and the first hit in key order wins. An empty
            // or unknown label gives 0.
            int index = Verbs.IndexOfValue(strValue);
            if (index < 0)
                return 0;
            return Verbs.Keys[index];
        }

        #endregion
    }
}
