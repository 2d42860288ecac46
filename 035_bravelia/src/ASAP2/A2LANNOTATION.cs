/*
 * Three ASAP2 (A2L) nodes that each hold a few text parameters: ANNOTATION with its optional label
 * and origin, ANNOTATION_TEXT with its text lines, and AR_COMPONENT with its component type and
 * optional prototype. Each one reads its values from the parser's token list in
 * parseParameterList. It writes them back in writeNode under the node's indent and then calls
 * base.writeNode.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2
{
    /// <summary>
    /// An annotation of its parent: optional ANNOTATION_LABEL and ANNOTATION_ORIGIN, the text in
    /// an ANNOTATION_TEXT child.
    /// </summary>
    public sealed class A2LANNOTATION : A2LNODE
    {
        public A2LANNOTATION() { Type = A2LType.ANNOTATION; }
        /// <summary>Copy constructor.</summary>
        public A2LANNOTATION(A2LANNOTATION node, A2LNODE parent) : base(node, parent) { Label = node.Label; Origin = node.Origin; }
        internal A2LANNOTATION(int startLine) : base(startLine) { }

        /// <summary>
        /// Null means the keyword is absent, and writeNode then leaves the ANNOTATION_LABEL line
        /// out. The same holds for Origin.
        /// </summary>
        [Category(Constants.CATData), XmlAttribute]
        public string Label { get; set; }

        [Category(Constants.CATData), XmlAttribute]
        public string Origin { get; set; }

        /// <summary>
        /// A failure while writing this node's own lines is wrapped in a WriterException that names
        /// the node. The finally block still runs base.writeNode before that exception leaves the
        /// method.
        /// </summary>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string tabs = getContextIndent(this, true);
                wr.WriteLine();
                if (Label != null)
                    write(wr, tabs, true, "ANNOTATION_LABEL", escapeStr(Label));
                if (Origin != null)
                    write(wr, tabs, true, "ANNOTATION_ORIGIN", escapeStr(Origin));
            }
            catch (System.Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            // The loop stops one token short of the end, so every keyword it matches has a value
            // at ++i, and a keyword in last place is ignored. For example, the tokens
            // ANNOTATION_LABEL a ANNOTATION_ORIGIN b read from index 0 set Label to a at i 0, then
            // Origin to b at i 2. Unknown tokens are skipped, and a repeated keyword keeps its
            // last value.
            for (int i = startIndex; i < parameterList.Count - 1; i++)
            {
                switch (parameterList[i])
                {
                    case "ANNOTATION_LABEL": Label = parameterList[++i].unescapeStr(); break;
                    case "ANNOTATION_ORIGIN": Origin = parameterList[++i].unescapeStr(); break;
                }
            }
            return true;
        }
    }

    /// <summary>
    /// The text lines of an ANNOTATION; Text holds them joined by line feeds.
    /// </summary>
    public sealed class A2LANNOTATION_TEXT : A2LNODE
    {
        public A2LANNOTATION_TEXT() { Type = A2LType.ANNOTATION_TEXT; }
        /// <summary>Copy constructor.</summary>
        public A2LANNOTATION_TEXT(A2LANNOTATION_TEXT node, A2LNODE parent) : base(node, parent) { Text = node.Text; }
        internal A2LANNOTATION_TEXT(int startLine) : base(startLine) { }

        [Category(Constants.CATData), XmlAttribute]
        [Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string Text { get; set; }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string tabs = getContextIndent(this, true);
                wr.WriteLine();
                // A null Text writes one empty line. Otherwise each piece between line feeds is
                // escaped and written on its own line with no keyword.
                foreach (string line in (Text ?? string.Empty).Split('\n'))
                    write(wr, tabs, true, null, escapeStr(line));
            }
            catch (System.Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            var lines = new List<string>();
            // Every token from startIndex on becomes one text line. If there are none, Text
            // becomes the empty string.
            for (int i = startIndex; i < parameterList.Count; i++)
                lines.Add(parameterList[i].unescapeStr());
            Text = string.Join("\n", lines);
            return true;
        }
    }

    /// <summary>
    /// The AUTOSAR component type of a FUNCTION, optionally with the prototype it is derived from.
    /// </summary>
    public sealed class A2LAR_COMPONENT : A2LNODE
    {
        public A2LAR_COMPONENT() { Type = A2LType.AR_COMPONENT; }
        /// <summary>Copy constructor.</summary>
        public A2LAR_COMPONENT(A2LAR_COMPONENT node, A2LNODE parent) : base(node, parent) { ComponentType = node.ComponentType; PrototypeOf = node.PrototypeOf; }
        internal A2LAR_COMPONENT(int startLine) : base(startLine) { }

        [Category(Constants.CATData), XmlAttribute]
        public string ComponentType { get; set; }

        [Category(Constants.CATData), XmlAttribute]
        public string PrototypeOf { get; set; }

        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                string tabs = getContextIndent(this, true);
                wr.WriteLine();
                write(wr, tabs, true, null, escapeStr(ComponentType));
                // A null or empty PrototypeOf writes no prototype keyword. A set value goes out
                // through writeValue without escapeStr.
                if (!string.IsNullOrEmpty(PrototypeOf))
                    writeValue(wr, tabs, A2LC_AR_PROTOTYPE_OF, PrototypeOf);
            }
            catch (System.Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;
            // Expects a component type at startIndex. For example, the tokens T, the prototype
            // keyword and P give ComponentType T and PrototypeOf P. The keyword with no value
            // after it, or any other second token, leaves PrototypeOf unchanged. The prototype
            // value is taken without unescaping.
            ComponentType = parameterList[i++].unescapeStr();
            if (i + 1 < parameterList.Count && parameterList[i] == A2LC_AR_PROTOTYPE_OF)
                PrototypeOf = parameterList[i + 1];
            return true;
        }
    }
}
