/*
 * Maps text labels to one or more ranges of raw values, and reads and writes them as a
 * COMPU_VTAB_RANGE block. parseParameterList groups min, max, label triples by label into Verbs.
 * writeNode writes them back one range per line, preceded by the total range count. toPhysical and
 * toRaw convert between a raw number and a label using those ranges, falling back to the default
 * value.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.IO;
using System.Xml.Serialization;

using bravelia.ASAP2.Helpers;
using bravelia.ASAP2.Properties;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
    /// <summary>
    /// COMPU_VTAB_RANGE
    /// </summary>
    public sealed class A2LCOMPU_VTAB_RANGE : A2LCOMPU_TAB_BASE
    {
        #region NamedVariables

        /// <summary>
        /// Holds one list per label; a label that appears on several input lines collects all of
        /// its ranges here.
        /// </summary>
        readonly Dictionary<string, List<sRange>> _Verbs;

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="A2LCOMPU_VTAB_RANGE"/> class.
        /// </summary>
        public A2LCOMPU_VTAB_RANGE()
            : base()
        {
            _Verbs = new Dictionary<string, List<sRange>>();
            Type = A2LType.COMPU_VTAB_RANGE;
        }

        /// <summary>
        /// Copy constructor
        /// </summary>
        public A2LCOMPU_VTAB_RANGE(A2LCOMPU_VTAB_RANGE node, A2LNODE parent)
            : base(node, parent)
        {
            _Verbs = new Dictionary<string, List<sRange>>();
            // Each label gets a new list, so adding or removing ranges on the copy leaves the
            // source's lists untouched.
            foreach (var ranges in node.Verbs)
                Verbs[ranges.Key] = new List<sRange>(ranges.Value);
        }

        #endregion

        #region IA2LWriter

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                writeBase(wr);

                string line = getContextIndent(this, true);
                // The count written is the total number of ranges, not of labels: two labels with
                // two and three ranges give 5.
                int count = 0;
                foreach (var entry in Verbs.Values)
                    count += entry.Count;

                writeValue(wr, line, null, count.ToString());
                // Lines come out grouped by label in the dictionary's enumeration order, so ranges
                // of one label that were apart in the input end up next to each other.
                foreach (var entry in Verbs)
                    foreach (var entry2 in entry.Value)
                        wr.WriteLine(line + toDec(entry2.Min) + " " + toDec(entry2.Max) + " \"" + escapeStr(entry.Key) + "\"");

                if (!string.IsNullOrEmpty(DefaultValue))
                    write(wr, line, true, A2LC_DefaultValue, DefaultValue);
            }
            catch (Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        #endregion

        #region IA2LNode

        internal A2LCOMPU_VTAB_RANGE(int startLine)
            : base(startLine)
        {
            _Verbs = new Dictionary<string, List<sRange>>();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Verbal representations with their raw value ranges.
        /// </summary>
        [Category("Data")]
        [XmlIgnore]
        public Dictionary<string, List<sRange>> Verbs
        {
            get { return _Verbs; }
        }

        /// <summary>
        /// Serializable proxy for the verbs.
        /// </summary>
        [Browsable(false)]
        public DictionaryProxyComplex<string, List<sRange>> Verbs_
        {
            get { return new DictionaryProxyComplex<string, List<sRange>>(Verbs); }
            set { value.getDict(Verbs); }
        }

        #endregion

        #region IA2LNode

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // Reads the name, description and declared range count itself, without calling the
            // base parser.
            int nIndex = startIndex;
            Name = parameterList[nIndex++];
            Description = parameterList[nIndex++].unescapeStr();
            long count = parameterList[nIndex++].parse2IntVal();
            while (nIndex < parameterList.Count)
            {
                string par = parameterList[nIndex++];
                if (par == A2LC_DefaultValue)
                    DefaultValue = parameterList[nIndex++].unescapeStr();
                else
                {
                    // Each entry is a min, max, label triple, and its bounds are stored as given.
                    double min = par.parse2DoubleVal(false);
                    double max = parameterList[nIndex++].parse2DoubleVal(false);
                    string verb = parameterList[nIndex++].unescapeStr();
                    List<sRange> ranges;
                    if (!Verbs.TryGetValue(verb, out ranges))
                        Verbs[verb] = ranges = new List<sRange>();
                    ranges.Add(new sRange() { Min = min, Max = max });
                }
            }
            int rangeCount = 0;
            foreach (var ranges in Verbs.Values)
                rangeCount += ranges.Count;
            // Compares the declared count with the total number of ranges read, and only warns on
            // a mismatch.
            if (rangeCount != count)
                parser.onParserMessage(new ParserEventArgs(this, MessageType.Warning, string.Format(Resources.strNumberValuePairsInvalid, count, rangeCount)));
            return true;
        }

        #endregion

        #region Conversion

        /// <summary>
        /// Converts a raw value into its verbal representation.
        /// </summary>
        public string toPhysical(double rawValue)
        {
            // Returns the first label with a range that holds the value, both bounds included,
            // searching labels in dictionary order; where ranges overlap, the label met first
            // wins. NaN fails every comparison and so gets the default.
            foreach (var entry in Verbs)
                foreach (var range in entry.Value)
                    if (rawValue >= range.Min && rawValue <= range.Max)
                        return entry.Key;
            return DefaultValue;
        }

        /// <summary>
        /// Converts a verbal representation into its raw value.
        /// </summary>
        public double toRaw(string physValue)
        {
            List<sRange> ranges;
            // Returns the lower bound of the label's first stored range, e.g. 1 for a label with
            // ranges 1..3 and 7..9. An unknown label gives 0, and a null label throws
            // ArgumentNullException from the dictionary.
            if (Verbs.TryGetValue(physValue, out ranges))
                return ranges[0].Min;
            return 0;
        }

        #endregion
    }
}
