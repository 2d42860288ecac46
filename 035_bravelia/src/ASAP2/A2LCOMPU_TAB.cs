/*
 * Stores one COMPU_TAB block as a sorted map from raw key to physical value, plus an optional
 * numeric default. parseParameterList reads the three common fields through the base class, then a
 * pair count, then raw/physical pairs mixed with default-value keywords. writeNode writes the
 * common part, the count, the pairs in key order and the numeric default. toPhysical looks up a
 * raw value by key, and the toRaw overloads search the other way, by value.
 */
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Design;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    /// <summary>
    /// ASAP2 Block: Conversion table from raw to physical values
    /// </summary>
    public sealed class A2LCOMPU_TAB : A2LCOMPU_TAB_BASE
    {
        #region Constructor
        public A2LCOMPU_TAB()
        {
            this.Type = A2LType.COMPU_TAB;
        }

        public A2LCOMPU_TAB(A2LCOMPU_TAB node, A2LNODE parent) : base(node, parent) // copy
        {
            // The pairs are copied into a new SortedList, so the copy and the source do not share
            // one collection.
            Values = new SortedList<float, double>(node.Values);
            DefaultValueNumeric = node.DefaultValueNumeric;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                writeBase(wr);
                string indent = getContextIndent(this, true);
                writeValue(wr, indent, null, Values.Count.ToString());
                foreach (var v in Values)
                {
                    write(
                        wr, indent, false, toDec(v.Key), toDec(v.Value));
                }

                // NaN marks an unset numeric default, so the entry is written only once a value
                // has been parsed or assigned.
                if (!double.IsNaN(DefaultValueNumeric))
                {
                    writeValue(wr, indent, A2LC_DefaultValueNum, toDec(DefaultValueNumeric));
                }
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

        internal A2LCOMPU_TAB(Int32 startLine) : base(startLine) { }

        [Category("Data")]
        [XmlIgnore]
        public SortedList<float, double> Values { get; set; } = new SortedList<float, double>();

        private double fDefaultValueNumeric = double.NaN;
        [Category("Data")]
        [XmlAttribute]
        public double DefaultValueNumeric
        {
            get { return fDefaultValueNumeric; }
            set { fDefaultValueNumeric = value; }
        }

        /// <summary>
        /// Values is excluded from XML serialization, so this public read/write property is the one
        /// XmlSerializer sees; each read wraps Values in a new proxy.
        /// </summary>
        [Browsable(false)]
        public DictionaryProxy<float, double> Values_ 
        {
            get { return new DictionaryProxy<float, double>(this.Values); }
            set { value.getDict(this.Values); }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, Int32 startIndex)
        {
            base.parseParameterList(parser, ref parameterList, startIndex);
            // The base class has consumed name, description and conversion type, so the pair count
            // sits three parameters after startIndex.
            int i = startIndex + 3;
            long count = parameterList[i++].parse2IntVal();

            while (i < parameterList.Count)
            {
                var tmp = parameterList[i++];
                switch (tmp)
                {
                    // Default-value keywords may appear between pairs; each takes exactly one
                    // following parameter before the loop resumes.
                    case A2LC_DefaultValue:
                    {
                        DefaultValue = parameterList[i++];
                        continue;
                    }
                    case A2LC_DefaultValueNum:
                    {
                        DefaultValueNumeric = parameterList[i++].parse2DoubleVal(false);
                        continue;
                    }
                }

                // Raw keys are parsed as integers and stored as float keys.
                long key = tmp.parse2IntVal();
                double value = parameterList[i++].parse2DoubleVal(false);
                // A repeated raw key keeps the first value and raises a warning; the duplicate's
                // value has already been consumed.
                if (Values.ContainsKey((float)key))
                {
                    parser.onParserMessage(new ParserEventArgs(this, MessageType.Warning, 
                        string.Format(Properties.Resources.strVerbAlreadyExisting, key)));
                    continue;
                }
                Values[(float)key] = value;
            }

            // A declared count that differs from the number of stored pairs is reported as an
            // error, yet parsing still succeeds. Duplicates dropped above count toward this
            // mismatch.
            if (Values.Count != count)
            {
                // count mismatch
                parser.onParserMessage(new ParserEventArgs(this, MessageType.Error, 
                    string.Format(Properties.Resources.strNumberValuePairsInvalid, count, Values.Count)));
            }
            return true;
        }


        /// <summary>
        /// Convert.ToInt64 rounds to the nearest integer with ties to even, so 2.5 looks up key 2
        /// and 3.5 looks up key 4. A missing key yields DefaultValueNumeric, and a NaN or
        /// out-of-range raw value makes Convert.ToInt64 throw OverflowException.
        /// </summary>
        public double toPhysical(double rawValue)
        {
            // lookup
            if (!Values.TryGetValue((float)Convert.ToInt64(rawValue), out double val))
            {
                return DefaultValueNumeric; // could be NaN
            }
            return val;
        }

        /// <summary>
        /// Parses the text as a number, then searches the same way as toRaw(double).
        /// </summary>
        public double toRaw(string strValue)
        {
            // lookup
            var physicalValue = strValue.parse2DoubleVal(false);
            return Values.Keys[Values.IndexOfValue(physicalValue)];
        }

        /// <summary>
        /// IndexOfValue is a linear, exact-equality search that returns the first match in key
        /// order. A value not in the table gives index -1, and Keys[-1] then throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        public double toRaw(double physicalValue)
        {
            // lookup
            return Values.Keys[Values.IndexOfValue(physicalValue)];
        }
    }
}
