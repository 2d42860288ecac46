/*
 * Stores a forbidden combination of variant-coding choices as string key/value pairs. The
 * dictionary is created in both constructors and never replaced, so ForbiddenDict is never null.
 * The parser fills it from consecutive token pairs. writeNode writes each entry as a key followed
 * by its value.
 */
using bravelia.ASAP2.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    /// <summary>
    /// ASAP2 Variant Coding forbidden combination
    /// </summary>
    public sealed class A2LVAR_FORBIDDEN_COMB : A2LNODE
    {
        /// <summary>
        /// Readonly, so callers can change its contents but cannot swap the instance.
        /// </summary>
        private readonly Dictionary<string, string> forbiddenAlts;

        /// <summary>
        /// Constructor for A2LVAR_FORBIDDEN_COMB
        /// </summary>
        public A2LVAR_FORBIDDEN_COMB()
            : base()
        {
            this.forbiddenAlts = new Dictionary<string, string>();
            this.Type = A2LType.VAR_FORBIDDEN_COMB;
        }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string indent = getContextIndent(this, true);
                wr.WriteLine();
                // Entries are written in the dictionary's enumeration order, which is not
                // guaranteed to match the order read from the file.
                foreach (var fa in this.ForbiddenDict)
                    writeValue(wr, indent, fa.Key, fa.Value);
            }
            catch (System.Exception ex)
            { throw new WriterException(this, string.Empty, ex); }
            finally
            { base.writeNode(wr, major, minor, filteredNodes); }
        }

        internal A2LVAR_FORBIDDEN_COMB(int startLine) : base(startLine) { this.forbiddenAlts = new Dictionary<string, string>(); }

        [Category("Data"), XmlIgnore]
        public Dictionary<string, string> ForbiddenDict { get { return this.forbiddenAlts; } }

        [Browsable(false)]
        public DictionaryProxy<string, string> ForbiddenDict_
        {
            get { return new DictionaryProxy<string, string>(this.ForbiddenDict); }
            set { value.getDict(this.ForbiddenDict); }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int pos = startIndex;
            while (pos < parameterList.Count)
                this.ForbiddenDict[parameterList[pos++]] = parameterList[pos++];
            return true;
        }
    }
}
