/*
 * Keeps an ASAP2 block whose contents are not interpreted, storing its body as raw text and
 * writing it back unchanged between a /begin and /end line. The keyword used on both lines is Name
 * when Type is UNSUPPORTED, and otherwise the keyword of the node's own type.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2
{
    /// <summary>
    /// The A2LUNSUPPORTEDNODE is an A2L-ASAP node holding unknown contents.
    /// </summary>
    public class A2LUNSUPPORTEDNODE : A2LNAMEDNODE
    {
        protected internal A2LUNSUPPORTEDNODE()
        {
        }
        /// <summary>Copy constructor.</summary>
        public A2LUNSUPPORTEDNODE(A2LUNSUPPORTEDNODE node, A2LNODE parent) : base(node, parent)
        {
            Content   = node.Content;  
        }
        /// <summary>
        /// Left empty because writeNode writes the /begin line itself.
        /// </summary>
        internal override void beginWrite(StreamWriter wr)
        {
        }
        internal override void endWrite(StreamWriter wr)
        {
            wr.WriteLine(getContextIndent(this, false) + "/end " + (this.Type == A2LType.UNSUPPORTED ? Name : Type.ToString()));
        }
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
        {
            try
            {
                // The trailing space separates the keyword from the raw content that follows on
                // the same line.
                wr.Write(getContextIndent(this, false) + "/begin " + (this.Type == A2LType.UNSUPPORTED ? Name : Type.ToString()) + " ");
                // With empty or null content no newline is written, so the next output continues
                // on the /begin line.
                if (Content != null && Content.Length > 0)
                    wr.WriteLine(Content);
            }
            catch (System.Exception ex)
            {
                throw new WriterException(this, string.Empty, ex);
            }
            finally
            {
                // Runs even when writing fails, before the wrapped WriterException leaves the
                // method.
                base.writeNode(wr, major, minor, filteredNodes);
            }
        }
        protected A2LUNSUPPORTEDNODE(int startLine) : base(startLine)
        {
            Type = A2LType.UNSUPPORTED;
        }
        internal A2LUNSUPPORTEDNODE(int startLine, string name) : base(startLine, name)
        {
            Type = A2LType.UNSUPPORTED;
        }
        /// <summary>
        /// Gets/sets node contents (all lines between /begin XXX and /end XXX ).
        /// </summary>
        [Category("Data"), XmlIgnore, Editor(typeof(System.ComponentModel.Design.MultilineStringEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string Content { get; set; }
        /// <summary>
        /// Sealed and always true: the parameters are never interpreted here; subclasses change how
        /// the content is read by overriding setContent.
        /// </summary>
        internal sealed override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            return true;
        }
        // called after parsing a single ASAP node. Can be overridden to provide custom content interpretiation in case of a syntax error otherwise
        protected internal virtual void setContent(A2LParser parser, ref List<string> parameterList, int startIndex, System.Text.StringBuilder content)
        {
            Content = content.ToString();
        }
    }
}
