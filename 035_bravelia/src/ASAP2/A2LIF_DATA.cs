/*
 * Represents an IF_DATA block that is first kept as unsupported raw content and that, when its
 * content is set, tries to replace itself with a specialised node. The first token after
 * startIndex selects the block kind. For the two protocol kinds, the next token is parsed as an
 * A2LType name to pick a DP_BLOB, KP_BLOB or ADDRESS_MAPPING node. On a successful swap, the new
 * node takes this node's place in the parent's Childs and the method returns early. In every other
 * case the base setContent stores the content as usual.
 */
using System;
using System.Text;
using System.Xml.Serialization;
using bravelia.ASAP2.CCP;
using bravelia.ASAP2.KWP;

namespace bravelia.ASAP2
{
    public class A2LIF_DATA : A2LUNSUPPORTEDNODE
    {
        #region Constructors

        public A2LIF_DATA()
        {
            Type = A2LType.IF_DATA;
        }

        // Copy ctor
        public A2LIF_DATA(A2LIF_DATA node, A2LNODE parent) : base(node, parent)
        {
        }

        internal A2LIF_DATA(int startLine) : base(startLine)
        {
        }

        #endregion


        #region Properties
        /// <summary>
        /// Setting Name also overwrites Content with the same value.
        /// </summary>
        [XmlAttribute]
        public sealed override string Name { get => base.Name; set => Content = base.Name = value; }
        #endregion


        #region Methods

        /// <summary>
        /// Recognition runs only when more than two tokens remain. Example: Count 5 with startIndex
        /// 2 leaves 3, so it runs; with Count 4 only 2 remain, and the base handles everything.
        /// </summary>
        protected internal override void setContent(A2LParser parser, ref System.Collections.Generic.List<string> parameterList, int startIndex, StringBuilder content)
        {
            int i = startIndex;
            if(parameterList.Count - i > 2)
            {
                string s1 = parameterList[i++];
                switch (s1)
                {
                    case A2LC_ASAP1B_CCP:
                        {
                            A2LCCP_NAMEDNODE current = null;
                            // If the token does not name an A2LType, or names one other than these
                            // three, current stays null and the block falls back to the base
                            // content.
                            if (Enum.TryParse<A2LType>(parameterList[i++], out var type))
                            {
                                switch (type)
                                {
                                    case A2LType.DP_BLOB:
                                        current = new A2LCCP_DP_BLOB(Parent, StartLine, EndLine, type);
                                        break;
                                    case A2LType.KP_BLOB:
                                        current = new A2LCCP_KP_BLOB(Parent, StartLine, EndLine, type);
                                        break;
                                    case A2LType.ADDRESS_MAPPING:
                                        current = new A2LCCP_ADDRESS_MAPPING(Parent, StartLine, EndLine, type);
                                        break;
                                }
                            }
                            // The specialised parser starts after the type token. Parent must be
                            // non-null here, because the swap edits its Childs directly.
                            if (current != null && current.parseParameterList(parser, ref parameterList, i))
                            {
                                // Replace if
                                Parent.Childs.Remove(this);
                                Parent.Childs.Add(current);
                                return;
                            }
                            break;
                        }
                    case A2LC_ASAP1B_KWP2000:
                        {
                            A2LKWP_NAMEDNODE current = null;
                            if (Enum.TryParse<A2LType>(parameterList[i++], out var type))
                            {
                                switch (type)
                                {
                                    case A2LType.DP_BLOB:
                                        current = new A2LKWP_DP_BLOB(Parent, StartLine, EndLine, type);
                                        break;
                                    case A2LType.KP_BLOB:
                                        current = new A2LKWP_KP_BLOB(Parent, StartLine, EndLine, type);
                                        break;
                                    case A2LType.ADDRESS_MAPPING:
                                        current = new A2LKWP_ADDRESS_MAPPING(Parent, StartLine, EndLine, type);
                                        break;
                                }
                            }
                            if (current != null && current.parseParameterList(parser, ref parameterList, i))
                            {
                                // Replace if
                                Parent.Childs.Remove(this);
                                Parent.Childs.Add(current);
                                return;
                            }
                            break;
                        }
                    // The parser's return value is ignored here, so only an exception stops the
                    // swap and sends the block on to base.setContent.
                    case A2LC_CP_EXT:
                        {
                            try
                            {
                                var ext = new A2LCANAPE_EXT(Parent, StartLine, EndLine);
                                ext.parseParameterList(parser, ref parameterList, i);
                                Parent.Childs.Remove(this);
                                Parent.Childs.Add(ext);
                            }
                            catch
                            {
                                break;
                            }
                            return;
                        }
                    case A2LC_CP_ADDRESS_UPDATE:
                        {
                            try
                            {
                                // The new node's parser reads its Name from the token before i,
                                // which is this case's keyword token.
                                var adrupd = new A2LCANAPE_ADDRESS_UPDATE(Parent, StartLine, EndLine);
                                if (adrupd.parseParameterList(parser, ref parameterList, i))
                                {
                                    // Children already attached to this node are moved onto the
                                    // replacement before the swap, so they stay in the tree.
                                    if (Childs != null)
                                    {
                                        foreach (A2LNODE child in Childs)
                                        {
                                            adrupd.addChild(child, false);
                                        }
                                    }
                                    Parent.Childs.Remove(this);
                                    Parent.Childs.Add(adrupd);
                                    return;
                                }
                            }
                            catch
                            {
                            }
                            break;
                        }
                }
            }
            // Reached whenever no replacement took place: too few tokens, an unknown keyword, a
            // failed type parse, a false parse result or a caught exception.
            base.setContent(parser, ref parameterList, startIndex, content);
        }

        #endregion
    }
}
