using System;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;

namespace bravelia.ASAP2.KWP
{
	/// <summary>
	/// A2L KWP2000 named node
	/// </summary>
	public abstract class A2LKWP_NAMEDNODE : A2LKWP_NODE
	{
        protected A2LKWP_NAMEDNODE() { }

        /// <summary>
        /// Override WriteStart method for named node
        /// </summary>
        /// <param name="wr"></param>
        internal override void beginWrite(StreamWriter wr)
		{
			base.beginWrite(wr);
            // The name follows the block keyword on the same line, separated by a single space.
            wr.Write(" " + Name);
        }

        /// <summary>
        /// Override to WriteEnd method for named node
        /// </summary>
        /// <param name="wr"></param>
        internal sealed override void endWrite(StreamWriter wr)
		{
			// Sealed, so every named KWP block closes with "/end" and its Type, whatever a
			// subclass writes between start and end.
			wr.WriteLine(string.Format("{0} {1}", "/end", Type));
		}


        /// <summary>
        /// A2LKWP_NAMEDNODE instance
        /// </summary>
        protected A2LKWP_NAMEDNODE(A2LNODE parent, int startLine, int endLine, A2LType subType) : base(startLine)
		{
			Parent = parent;
			// Blocks built by the parser always get IF_DATA as Type. The kind of block is held in
			// SubType.
			Type = A2LType.IF_DATA;
			EndLine = endLine;
            SubType = subType;
		}

        #region Properties
        /// <summary>
        /// The unique name of the A2LKWP_NAMEDNODE.
        /// </summary>
        [XmlAttribute, Category("Data"),
        Description("The unique name of the A2LKWP_NAMEDNODE."), ReadOnly(true)]
        public sealed override string Name
        {
            // The name is always built from SubType. A value passed to the setter is stored in the
            // base but never returned here.
            get { return "ASAP1B_KWP2000 " + SubType.ToString(); }
            set { base.Name = value; }
        }

        /// <summary>
        /// Gets/Sets the subtype of A2LKWP_NAMEDNODE.
        /// </summary>
        [XmlAttribute, Category("Data")]
        public A2LType SubType { get; set; }
        #endregion
    }
}
