/*
 * Holds a KWP2000 routine parameter: a flash result code, a local routine number and an optional
 * RNC result byte array. parseParameterList reads these from the token list in that order, and
 * writeNode emits them in the same order, so a written node can be read back the same way.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
using bravelia.ASAP2.Helpers;
using bravelia.Helpers;

namespace bravelia.ASAP2.KWP
{
    /// <summary>
    /// A2L KWP2000 routine parameter
    /// </summary>
    public sealed class A2LKWP_ROUTINE_PARA : A2LKWP_NODE
    {
        /// <summary>
        /// A2LKWP_ROUTINE_PARA instance
        /// </summary>
        public A2LKWP_ROUTINE_PARA()
        {
            Type = A2LType.ROUTINE_PARA;
        }

        #region Methods
        /// <summary>
        /// Write A2LKWP_ROUTINE_PARA to file
        /// </summary>
        /// <param name="wr"></param>
        /// <param name="filteredNodes"></param>
        internal override void writeNode(StreamWriter wr, int major, int minor, HashSet<string> filteredNodes)
		{
			try
			{
                // All values share the indent of this node's nesting depth.
                string tab = getContextIndent(this, true);
				wr.WriteLine();
                writeValue(wr, tab, null, Result.ToString());
                writeValue(wr, tab, null, LocalRoutineNo.ToString());
                // The RNC array goes out after the keyword A2LC_RNC_RESULT, matching what
                // parseParameterList expects.
                writeArray(wr, tab, A2LC_RNC_RESULT, RNC_RESULT, true);
            }
			catch (Exception ex)
			{
				throw new WriterException(this, string.Empty, ex);
			}
			finally
			{
				// The base write runs in finally, so the node is closed even when a value above
				// fails to write.
				base.writeNode(wr, major, minor, filteredNodes);
			}
		}

		/// <summary>
		/// A2LKWP_ROUTINE_PARA
		/// </summary>
		internal A2LKWP_ROUTINE_PARA(int startLine) : base(startLine) { }
        #endregion

        #region Properties

        /// <summary>
        /// Gets/Sets the <seealso cref="KWP_FLASH_RESULT"/> result/error code.
        /// </summary>
        [XmlAttribute, Category("Data"), DefaultValue(KWP_FLASH_RESULT.RequestRoutineResults)]
        public KWP_FLASH_RESULT Result { get; set; }

        /// <summary>
        /// Gets/Sets the local routine number.
        /// </summary>
        [XmlAttribute, Category("Data")]
        public ushort LocalRoutineNo { get; set; }

        /// <summary>
        /// Gets/Sets RNC calculation result.
        /// </summary>
        [Category("Data")]
        public byte[] RNC_RESULT { get; set; }
        #endregion

        internal override bool parseParameterList(A2LParser parser, ref List<string> parameterList, int startIndex)
        {
            int i = startIndex;

            // The first two tokens are positional: the result enum, then the routine number.
            Result = parameterList[i++].parseEnum<KWP_FLASH_RESULT>(parser, this, false);
            LocalRoutineNo = (ushort)parameterList[i++].parse2IntVal();

            var tempList = new List<byte>();
            // Before the keyword, list is a separate list that is never stored, so bytes ahead of
            // A2LC_RNC_RESULT are dropped.
            var list = new List<byte>();
            while (i < parameterList.Count)
            {
                string s;
                switch (s = parameterList[i++])
                {
                    case A2LC_RNC_RESULT:
                        // After the keyword, bytes go into tempList: tokens "A2LC_RNC_RESULT 0x12
                        // 0x34" give RNC_RESULT {0x12, 0x34}.
                        list = tempList;
                        break;
                    default:
                        list?.Add((byte)s.parse2IntVal());
                        break;
                }
            }
            // With no bytes after the keyword, RNC_RESULT keeps its earlier value, which is null
            // for a new node.
            if (tempList.Count > 0)
            {
                RNC_RESULT = tempList.ToArray();
            }
            return true;
        }
    }
}
